''' <summary>The self-check workbooks: frmPccI30 and frmPccI40 in mode 1, frmPccI80 with TYPE=20181228A4.</summary>
Public Class WorkbookTests
    ''' <summary>
    ''' Text is encoded with Encoding.Default rather than a named encoding, so the bytes written for
    ''' the Chinese fields depend on the machine's default encoding.
    ''' </summary>
    Public Shared Sub WriteInput(ByVal name As String, ByVal content As String)
        File.WriteAllText(Path.Combine(ProgramDir, name), content, Text.Encoding.Default)
    End Sub

    ''' <summary>
    ''' CreateDirectory does nothing when the folder already exists, so the next line always has a
    ''' folder to list; only files are deleted, and any subfolders stay.
    ''' </summary>
    Private Shared Sub EmptyOutputFolder(ByVal folder As String)
        Directory.CreateDirectory(Path.Combine(ProgramDir, folder))
        Array.ForEach(Directory.GetFiles(Path.Combine(ProgramDir, folder)), AddressOf File.Delete)
    End Sub

    ''' <summary>The first sheet's rows, each as the text of its cells.</summary>
    Private Shared Function ReadSheet(ByVal workbook As String) As List(Of String())
        Using stream As New FileStream(workbook, FileMode.Open, FileAccess.Read)
            Dim sheet = New HSSFWorkbook(stream).GetSheetAt(0)
            ' Every index from 0 to LastRowNum is read, so a gap in the sheet makes GetRow return
            ' Nothing and the test fails; Cells holds only defined cells, so an expected "" means
            ' that cell exists but is empty.
            Return Enumerable.Range(0, sheet.LastRowNum + 1).Select(Function(i) sheet.GetRow(i).Cells.Select(Function(c) c.ToString()).ToArray()).ToList()
        End Using
    End Function

    <Theory>
    <InlineData("I30", "sampleSelfTest_i30.txt", "i30pdf/NewExcel_i30.xls")>
    <InlineData("I40", "sampleSelfTest_I40.txt", "I40pdf/NewExcel_I40.xls")>
    Public Sub ModeOneFillsTheCityWorkbook(ByVal form As String, ByVal request As String, ByVal workbook As String)
        ' Removing the old workbook means the read below can pass only on a file this run wrote.
        File.Delete(Path.Combine(ProgramDir, workbook))
        ' The request has five slash-separated fields with mode 1 first; the name and address
        ' fields are expected back in rows 1 and 2.
        WriteInput(request, "1/王大明/新北市板橋區文化路一段1號/K001/A")
        Dim run = RunProgram(60, form)
        Assert.True(run.Ended, run.Output)
        Assert.Equal(1, run.Dialogs)
        Dim rows = ReadSheet(Path.Combine(ProgramDir, workbook))
        Assert.Equal({"起造人", "王大明", ""}, rows(1))
        Assert.Equal({"申請基地", "新北市板橋區文化路一段1號", ""}, rows(2))
        ' Only rows from index 4 on are checked, each needing "V" in its third cell.
        Assert.All(rows.Skip(4), Sub(row) Assert.Equal("V", row(2)))
    End Sub

    <Fact>
    Public Sub TypeA4FillsTheOpenSpaceWorkbookWithTheKey()
        ' As on a fresh install: no i80pdf folder yet.
        If Directory.Exists(Path.Combine(ProgramDir, "i80pdf")) Then Directory.Delete(Path.Combine(ProgramDir, "i80pdf"), True)
        Dim workbook = Path.Combine(ProgramDir, "i80pdf", "NewExcel_i80.xls")
        ' The key comes from an argument, not a request file, and is expected in row 1.
        Dim run = RunProgram(60, "INDEX_KEY=C0099", "TYPE=20181228A4")
        Assert.True(run.Ended, run.Output)
        Assert.Equal(1, run.Dialogs)
        Dim rows = ReadSheet(workbook)
        Assert.Equal({"案件編號", "C0099", ""}, rows(1))
        ' No address is supplied, so the address row keeps an empty value cell.
        Assert.Equal({"申請基地", "", ""}, rows(2))
        Assert.All(rows.Skip(4), Sub(row) Assert.Equal("V", row(2)))
    End Sub

    <Theory>
    <InlineData("I30", "sampleSelfTest_i30.txt", "i30pdf")>
    <InlineData("I40", "sampleSelfTest_I40.txt", "I40pdf")>
    Public Sub AnotherModeClosesWithoutOutput(ByVal form As String, ByVal request As String, ByVal folder As String)
        EmptyOutputFolder(folder)
        ' Mode 3 still carries all five fields, so the field-count error cannot be the reason for
        ' the empty folder.
        WriteInput(request, "3/王大明/新北市板橋區/K001/A")
        Dim run = RunProgram(60, form)
        Assert.True(run.Ended, run.Output)
        Assert.Equal(0, run.Dialogs)
        Assert.Empty(Directory.GetFiles(Path.Combine(ProgramDir, folder)))
    End Sub

    <Theory>
    <InlineData("I30", "sampleSelfTest_i30.txt", "i30pdf")>
    <InlineData("I40", "sampleSelfTest_I40.txt", "I40pdf")>
    Public Sub ARequestOfFewerThanFiveFieldsShowsItsErrorAndWritesNothing(ByVal form As String, ByVal request As String, ByVal folder As String)
        EmptyOutputFolder(folder)
        WriteInput(request, "1/王大明/新北市板橋區")
        ' The error skips the form's Close, so the form stays open once the message is answered.
        Dim run = RunProgram(8, form)
        ' Ended is not asserted here, since the program is expected to still be running.
        Assert.Equal(1, run.Dialogs)
        Assert.Empty(Directory.GetFiles(Path.Combine(ProgramDir, folder)))
    End Sub
End Class
