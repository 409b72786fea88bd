''' <summary>
''' The review sheets of frmPccI30 and frmPccI40 (mode 2), with the permit-service stand-in that
''' run.sh starts.
''' </summary>
Public Class ReviewSheetTests
    ''' <summary>
    ''' Base64 of UTF-8 JSON is the form the data files take; DocImp's Decode reverses it.
    ''' </summary>
    Public Shared Function Encode(ByVal json As String) As String
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(json))
    End Function

    ''' <summary>A data file's JSON: every key the forms read, the marks all Y unless given.</summary>
    Public Shared Function DataJson(ByVal ParamArray marks() As String) As String
        Dim values As New Dictionary(Of String, String) From {
            {"SCD_NO", "S1090001"}, {"SCD_SEQ", "1"}, {"REG_KIND", "新建"}, {"P01_NAME", "王大明"}, {"CTC_NUM", "CT-12"},
            {"ADDR_DES", "新北市板橋區文化路一段1號"}, {"LAND_DES", "文化段100地號"}, {"Check_YN", "Y"}, {"CODE39", "K001A"},
            {"P02_NAME", "陳建築師"}, {"P02_TEL", "02-22223333"}, {"CONT_NAME", "大明營造"}, {"BMSBASE_LICLINK_1", "L-1"}}
        ' L_1 to L_10 and C_1 to C_5 default to Y before the marks are applied.
        For n = 1 To 10 : values("L_" & n) = "Y" : Next
        For n = 1 To 5 : values("C_" & n) = "Y" : Next
        For Each mark In marks
            Dim parts = mark.Split("="c)
            ' A value of "-" removes the key, so the form meets a missing key; "KEY=" keeps the
            ' key with an empty value.
            If parts(1) = "-" Then values.Remove(parts(0)) Else values(parts(0)) = parts(1)
        Next
        Return Newtonsoft.Json.JsonConvert.SerializeObject(values)
    End Function

    ''' <summary>Runs the form's own Load in this process, answering its messages; returns the table it built.</summary>
    Private Shared Function LoadForm(ByVal form As Form, ByRef dialogs As Integer) As DataTable
        ' The stubs folder goes first on PATH, so a program the form starts by name is looked up
        ' there before anywhere else.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(RepoRoot, "stubs") & ":" & Environment.GetEnvironmentVariable("PATH"))
        SetField(form, "SystemPath", ProgramDir)
        ' Form1_Load is invoked directly with a Nothing sender; the count is the number of message
        ' boxes the answering thread clicked.
        dialogs = AnswerDialogs(Sub() CallPrivate(form, "Form1_Load", Nothing, EventArgs.Empty))
        ' PrintTableWork is read after Load; it is Nothing when Load built no table, as
        ' WithTheServiceDownNoSheetIsMade expects.
        Return CType(GetField(form, "PrintTableWork"), DataTable)
    End Function

    Private Shared Function NewestDocument() As String
        ' Files are picked by write time, because DocImp names them by index key and running
        ' number, not by time.
        Return Directory.GetFiles(Path.Combine(ProgramDir, "docimp")).OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Last()
    End Function

    Public Shared Function NewForm(ByVal form As String) As Form
        ' Any other name gives frmPccI40.
        If form = "I30" Then Return New renovation.frmPccI30
        Return New renovation.frmPccI40
    End Function

    ''' <summary>A form whose folder is a temporary one holding only the given data file.</summary>
    Private Shared Function FormReading(ByVal form As String, ByVal dataFile As String, ByVal content As String) As Form
        ' A fresh folder per call, named with a 32-digit GUID, ensures that the form reads only
        ' the one data file written here.
        Dim folder = Path.Combine(Path.GetTempPath(), "renovation-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, dataFile), content)
        Dim sheetForm = NewForm(form)
        SetField(sheetForm, "SystemPath", folder)
        Return sheetForm
    End Function

    ''' <summary>The form's Public PrintWork(DataGridView), the review-sheet overload beside PrintWork(Integer).</summary>
    Private Shared Function PrintReviewTable(ByVal sheetForm As Form) As DataTable
        ' The parameter type DataGridView ByRef selects this overload over PrintWork(Integer);
        ' Nothing goes in as the argument.
        Return CType(sheetForm.GetType().GetMethod("PrintWork", {GetType(DataGridView).MakeByRefType()}).Invoke(sheetForm, {Nothing}), DataTable)
    End Function

    <Theory>
    <InlineData("I30", "sampleSelfTest_i30", "i30pdf\sampleSelfTest_i30.png")>
    <InlineData("I40", "sampleSelfTest_I40", "I40pdf\sampleSelfTest_I40.png")>
    Public Sub ModeTwoMakesTheSheetWithTheServicesCode(ByVal form As String, ByVal input As String, ByVal image As String)
        ' L_2 and C_3 are set to N, so the stored document differs from the defaults.
        Dim json = DataJson("L_2=N", "C_3=N")
        WorkbookTests.WriteInput(input & ".txt", "2/王大明/新北市板橋區/KEY" & form & "/A")
        WorkbookTests.WriteInput(input & "_D.txt", Encode(json))
        ' The image path keeps its backslash for the form's own output line checked below; '/' is
        ' used here to reach the file.
        File.Delete(Path.Combine(ProgramDir, image.Replace("\"c, "/"c)))
        Dim run = RunProgram(60, form)
        Assert.True(run.Ended, run.Output)
        Assert.Equal(0, run.Dialogs)
        Assert.True(File.Exists(Path.Combine(ProgramDir, image.Replace("\"c, "/"c))))
        Assert.Contains("explorer: " & ProgramDir & "\" & image, run.Output)
        Dim document = NewestDocument()
        ' DocImp stores the decoded datatext unchanged, so the stored file matches the JSON byte
        ' for byte.
        Assert.Equal(json, File.ReadAllText(document))
        Assert.StartsWith("KEY" & form, Path.GetFileName(document))

        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & DocImpPort)
        Dim dialogs As Integer
        Dim table = LoadForm(NewForm(form), dialogs)
        Assert.Equal(0, dialogs)
        ' The in-process Load sent one more document, so the newest file is its one, and CODE392
        ' holds that file's name without .json.
        Assert.Equal(Path.GetFileNameWithoutExtension(NewestDocument()), table.Rows(0)("CODE392"))
        Assert.Equal("王大明", table.Rows(0)("P01_NAME"))
    End Sub

    <Theory>
    <InlineData("I30", "sampleSelfTest_i30_D.txt")>
    <InlineData("I40", "sampleSelfTest_I40_D.txt")>
    Public Sub MarksFollowTheAnswers(ByVal form As String, ByVal dataFile As String)
        ' The marks cover N, a lowercase y, a removed key, "?", an empty value and a removed
        ' Check_YN.
        Using sheetForm = FormReading(form, dataFile, Encode(DataJson("L_2=N", "L_3=y", "L_4=-", "C_2=N", "C_3=?", "C_5=", "Check_YN=-")))
            Dim row = PrintReviewTable(sheetForm).Rows(0)
            ' Y, N and anything else, a missing key too, put the V in the _Y, _N and _NN columns.
            Assert.Equal({"V", "", ""}, {row("CODE_L1_Y"), row("CODE_L1_N"), row("CODE_L1_NN")})
            Assert.Equal({"", "V", ""}, {row("CODE_L2_Y"), row("CODE_L2_N"), row("CODE_L2_NN")})
            Assert.Equal({"", "", "V"}, {row("CODE_L3_Y"), row("CODE_L3_N"), row("CODE_L3_NN")})
            Assert.Equal({"", "", "V"}, {row("CODE_L4_Y"), row("CODE_L4_N"), row("CODE_L4_NN")})
            ' Y and N give ■ and □; any other value, a missing key too, no mark, not the mark before it.
            Assert.Equal({"■拆除執照", "□室內裝修", "變更使用者", "■變更起造人", "山坡地雜項執照"},
                         {row("CODE_C1"), row("CODE_C2"), row("CODE_C3"), row("CODE_C4"), row("CODE_C5")})
            Assert.Equal("", row("CHECK_YN"))
        End Using
    End Sub

    <Theory>
    <InlineData("I30", "sampleSelfTest_i30_D.txt")>
    <InlineData("I40", "sampleSelfTest_I40_D.txt")>
    Public Sub ADataFileOfAEqualsIsNoData(ByVal form As String, ByVal dataFile As String)
        ' A=== is not valid Base64, so PrintWork shows one message and returns Nothing instead of
        ' a table.
        Using sheetForm = FormReading(form, dataFile, "A===")
            Dim table As DataTable = Nothing
            Dim dialogs = AnswerDialogs(Sub() table = PrintReviewTable(sheetForm))
            Assert.Null(table)
            Assert.Equal(1, dialogs)
        End Using
    End Sub

    <Theory>
    <InlineData("I30", "sampleSelfTest_i30", "i30pdf/sampleSelfTest_i30.png")>
    <InlineData("I40", "sampleSelfTest_I40", "I40pdf/sampleSelfTest_I40.png")>
    Public Sub WithTheServiceDownNoSheetIsMade(ByVal form As String, ByVal input As String, ByVal image As String)
        WorkbookTests.WriteInput(input & ".txt", "2/王大明/新北市板橋區/KEY" & form & "/A")
        WorkbookTests.WriteInput(input & "_D.txt", Encode(DataJson()))
        File.Delete(Path.Combine(ProgramDir, image))
        ' Nothing listens on port 1.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:1")
        Dim dialogs As Integer
        Dim table = LoadForm(NewForm(form), dialogs)
        Assert.Equal(1, dialogs)
        Assert.Null(table)
        Assert.False(File.Exists(Path.Combine(ProgramDir, image)))
    End Sub
End Class
