''' <summary>The start and the job that needs no input: TYPE=20181228A3.</summary>
Public Class StartTests
    <Fact>
    Public Sub SelfCheckSheetA3IsWrittenAndTheFormEnds()
        Dim image = Path.Combine(ProgramDir, "i80print", "sampleSelfTest_I802.0.png")
        File.Delete(image)
        Dim run = RunProgram(60, "INDEX_KEY=X", "TYPE=20181228A3")
        Assert.True(run.Ended, run.Output)
        Assert.Equal(0, run.Dialogs)
        Using picture As New Drawing.Bitmap(image)
            ' An A4 page at the forms' 250 dpi.
            Assert.Equal(2067, picture.Width)
        End Using
        RepeatRunReplaces(image, "INDEX_KEY=X", "TYPE=20181228A3")
    End Sub
End Class
