' Stand-in for the cities' permit service (docupload/docimp), a government server that can't be had
' here. Run as: mono DocImp.exe PORT FOLDER. It listens on 127.0.0.1:PORT, where the program reaches it
' as its HTTP proxy, so it answers GET .../docupload/docimp?index_key=...&datatext=...&arccheck=...
' for either city's host. It keeps each document it receives, decoded, as a file in FOLDER, and replies
' with the new document's barcode value; a datatext that does not decode gets 400.
Module Program
    ' The forms put the reply into CODE392, whose MaxLength is 20.
    Const CodeLength As Integer = 20

    Sub Main(ByVal args As String())
        Dim folder As String = args(1)
        Directory.CreateDirectory(folder)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim requestLine As String = reader.ReadLine()
                Do While reader.ReadLine() <> ""
                Loop
                Dim status As String = "404 Not Found", body As String = ""
                ' With a proxy the target is the whole URL, http://<city host>/docupload/docimp?...
                Dim target As String = If(requestLine, "").Split(" "c).ElementAtOrDefault(1)
                Dim parts() As String = If(target, "").Split(New Char() {"?"c}, 2)
                If parts(0).EndsWith("/docupload/docimp") Then
                    Dim query = HttpUtility.ParseQueryString(If(parts.Length > 1, parts(1), ""))
                    Dim document As String = Decode(query("datatext"))
                    If document Is Nothing Then
                        status = "400 Bad Request"
                    Else
                        body = Keep(folder, If(query("index_key"), ""), document)
                        status = "200 OK"
                    End If
                End If
                Console.WriteLine("docimp: " & status & " " & body)
                Dim content() As Byte = Encoding.UTF8.GetBytes(body)
                Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf &
                                                             "Content-Length: " & content.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(content, 0, content.Length)
            End Using
        Loop
    End Sub

    ''' <summary>The form's data file is Base64 of UTF-8 JSON; Nothing when it is missing or not Base64.</summary>
    Function Decode(ByVal datatext As String) As String
        If datatext Is Nothing Then Return Nothing
        Try
            Return Encoding.UTF8.GetString(Convert.FromBase64String(datatext))
        Catch ex As FormatException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stores the document under its barcode value: the index key, cut to leave room, followed by the
    ''' running number of the documents kept.
    ''' </summary>
    Function Keep(ByVal folder As String, ByVal indexKey As String, ByVal document As String) As String
        Dim number As String = (Directory.GetFiles(folder).Length + 1).ToString("0000")
        Dim code As String = Left(indexKey, CodeLength - number.Length) & number
        File.WriteAllText(Path.Combine(folder, code & ".json"), document, Encoding.UTF8)
        Return code
    End Function
End Module
