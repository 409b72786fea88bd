''' <summary>
''' Runs the form the first argument names: I30 runs frmPccI30, I40 runs frmPccI40, and anything else
''' runs frmPccI80, which reads its own KEY=VALUE arguments.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim first As String = If(args.Length > 0, args(0), "")
        Dim form As Form
        If first = "I30" Then
            form = New frmPccI30
        ElseIf first = "I40" Then
            form = New frmPccI40
        Else
            form = New frmPccI80
        End If
        Try
            Application.Run(form)
        Catch ex As ObjectDisposedException When form.IsDisposed
            ' Mono goes on showing a minimized form (frmPccI80) after its Load, and so finds the form
            ' that closed itself there already disposed. Its job was done by then.
        End Try
    End Sub
End Module
