''' <summary>frmPccI80's database reports, on a Build.mdb made from Build.sql and Case.sql.</summary>
Public Class DatabaseReportTests
    ''' <summary>
    ''' The shared constructor runs once, before the first test of the class, so every test here
    ''' reads the same Build.mdb. MakeDatabase deletes any earlier file and rebuilds it from
    ''' Build.sql and Case.sql in ProgramDir, where run.sh's program also reads it.
    ''' </summary>
    Shared Sub New()
        MakeDatabase(ProgramDir)
    End Sub

    ''' <summary>The form as its handlers set it up for a case, without its Load.</summary>
    Private Shared Function NewForm(ByVal key As String) As renovation.frmPccI80
        ' The form is built but never shown, so its Load never runs. Its private fields are set by
        ' reflection instead, and SetDBconnection is called, as its handlers would, before any
        ' PrintWork method is called on it.
        Dim form As New renovation.frmPccI80
        SetField(form, "SystemPath", ProgramDir)
        SetField(form, "strIndex_key", key)
        CallPrivate(form, "SetDBconnection")
        Return form
    End Function

    <Theory>
    <InlineData("A1", "renovation_i80_A1.0.png")>
    <InlineData("E1", "renovation_i80_C21_1_E1.0.png")>
    <InlineData("I40_17", "renovation_I40_17.0.png")>
    <InlineData("I40_18", "renovation_I40_18.0.png")>
    Public Sub TheReportImageIsWrittenAndTheFormEnds(ByVal type As String, ByVal image As String)
        ' The image is deleted first, so File.Exists afterwards proves this run wrote it. Each
        ' TYPE has its own file name; for example, E1 writes renovation_i80_C21_1_E1.0.png.
        Dim output = Path.Combine(ProgramDir, "i80print", image)
        File.Delete(output)
        ' Ended is False when the form did not close itself within 60 seconds; RunProgram then
        ' kills it.
        Dim run = RunProgram(60, "INDEX_KEY=K1", "TYPE=" & type, "YYYMMDD=1071228", "NO1=北", "NO2=123")
        Assert.True(run.Ended, run.Output)
        ' RunProgram counts every OK button it clicked, so a message box at any point in the run
        ' fails the test.
        Assert.Equal(0, run.Dialogs)
        Assert.True(File.Exists(output))
        ' RepeatRunReplaces backdates the image to the year 2000 and runs again with only
        ' INDEX_KEY and TYPE. It then checks that the write time moved on, which shows that an
        ' existing image is overwritten.
        RepeatRunReplaces(output, "INDEX_KEY=K1", "TYPE=" & type)
    End Sub

    <Fact>
    Public Sub ATypeWithNoReportFileShowsTheErrorAndWritesNoImage()
        ' Only 8 seconds are allowed, since no report is drawn. The one expected dialog is the
        ' error box.
        Dim run = RunProgram(8, "INDEX_KEY=K1", "TYPE=ZZ")
        Assert.Equal(1, run.Dialogs)
        ' The pattern renovation_i80_ZZ* matches any page suffix, such as ZZ.0.png.
        Assert.Empty(Directory.GetFiles(Path.Combine(ProgramDir, "i80print"), "renovation_i80_ZZ*"))
    End Sub

    ''' <summary>
    ''' Each row is one case key with the identity texts its first PrintWork row must hold; K2 shows
    ''' that COM_ID and COM_TEC_NO can differ.
    ''' </summary>
    <Theory>
    <InlineData("K1", "北市字第B000123號", "北市字第B000123號", "專甲K字第456-7")>
    <InlineData("K2", "北市字第C1234567-2號", "內營室技字號T5號", "士直甲K字第456")>
    <InlineData("K3", "內營室業字號88號", "內營室業字號88號", "內營室業字號55號")>
    <InlineData("K4", "新北字第000009號", "新北字第000009號", "K字第9")>
    Public Sub CompanyAndBuilderIdentities(ByVal key As String, ByVal comId As String, ByVal comTecNo As String, ByVal buildId As String)
        Using form = NewForm(key)
            ' Assert.Equal on two arrays compares them element by element, so all three columns
            ' are checked in one assertion.
            Dim row = form.PrintWork().Rows(0)
            Assert.Equal({comId, comTecNo, buildId}, {row("COM_ID"), row("COM_TEC_NO"), row("BUILD_ID")})
        End Using
    End Sub

    <Fact>
    Public Sub OfficeIdentitiesEndWithHao()
        Using first = NewForm("K1"), second = NewForm("K2")
            Assert.Equal("北市字第B12號", first.PrintWork_C21_1_E1().Rows(0)("BMSP02_COM_ID_WORD_DESC"))
            Assert.Equal("新北字第C34-5號", second.PrintWork_C21_1_E1().Rows(0)("BMSP02_COM_ID_WORD_DESC"))
        End Using
    End Sub

    <Fact>
    Public Sub DateAndNumberLine()
        Using dated = NewForm("K1"), undated = NewForm("K1")
            ' Only the dated form gets these fields. The undated one keeps its defaults, and its
            ' line stays "", so the date and number line is written only when they are set. Here
            ' 1071228 splits into 107, 12 and 28.
            SetField(dated, "sYYYMMDD", "1071228")
            SetField(dated, "sNO1", "北")
            SetField(dated, "sNO2", "123")
            Assert.Equal("107 年 12 月 28 日  北字第123號", dated.PrintWork().Rows(0)("YYYMMDD_NO1_NO2"))
            Assert.Equal("", undated.PrintWork().Rows(0)("YYYMMDD_NO1_NO2"))
        End Using
    End Sub

    <Fact>
    Public Sub CodeTableLookups()
        Using form = NewForm("K1"), other = NewForm("K2")
            Dim application = form.PrintWork().Rows(0)
            ' ZON, the last of two matches winning, and WORD.
            Assert.Equal({"新北市板橋區", "臺北市大同區", "北市", "新北"},
                         {application("APPL_ZIP_DESC"), application("COM_ZIP_DESC"), application("COM_ID_WORD_DESC"), application("BUILD_REG_WORD_DESC")})
            ' STC: the first character is CODE_SEQ and the rest SUB_SEQ.
            Assert.Equal({"地上一層", "屋頂突出物"}, form.PrintWork_BMSBLDD().Rows.Cast(Of DataRow)().Select(Function(r) r("STORY_CODE")))
            Assert.Equal("地上一層", form.PrintWork_BMSBLD_BLK().Rows(0)("STAIR_CODE"))
            ' SEC with ZON makes the land line; KIN for I80 joins the use categories.
            Dim applicant = form.PrintWork_C21_1_E1().Rows(0)
            Assert.Equal("新北市板橋區文化段100地號", applicant("BMSLAN_DIST_DESC"))
            Assert.Equal("臺北市大同區大同段200-5地號", other.PrintWork_C21_1_E1().Rows(0)("BMSLAN_DIST_DESC"))
            Assert.Equal("商業類B-1、文教類D-2", applicant("BMSBASE_USE_CATEGORY_CODE1"))
            ' KIN and STU for I40.
            Dim base = form.PrintWorkBMSBASE_I40_17().Rows(0)
            Assert.Equal("B-1娛樂場所    D-2文教設施", base("USE_CATEGORY_CODE1_DESC"))
            Assert.Equal({"鋼筋混凝土造      鋼骨造", "", "鋼骨造"}, {base("BUILDING_KIND1_DESC"), base("BUILDING_KIND2_DESC"), base("BUILDING_KIND3_DESC")})
        End Using
        ' A lookup whose query fails (K5's zip holds a stray quote) shows its error; the lookups after it still answer.
        Using broken = NewForm("K5")
            ' K5's failing zip lookup is answered by AnswerDialogs' second thread. Exactly one box
            ' is expected, and APPL_ZIP_DESC stays "" while COM_ZIP_DESC still resolves.
            Dim row As DataRow = Nothing
            Assert.Equal(1, AnswerDialogs(Sub() row = broken.PrintWork().Rows(0)))
            Assert.Equal({"", "臺北市大同區"}, {row("APPL_ZIP_DESC"), row("COM_ZIP_DESC")})
        End Using
    End Sub

    <Fact>
    Public Sub AddressesAndJoinedUsages()
        Using form = NewForm("K1")
            Dim applicant = form.PrintWork_C21_1_E1().Rows(0)
            ' Each address is the zip followed by the district and street parts; the part after ",
            ' " is the floor or room.
            Assert.Equal("220新北市板橋區文化路一段5巷12號之1, 3樓", applicant("BMSP01_O_ADDR"))
            Assert.Equal("103臺北市大同區民生路7弄地下2層之1, 5室", applicant("BMSP01_H_ADDR"))
            Assert.Equal("220新北市板橋區中山路7弄5-6號附1", applicant("BMSP01_ADDR"))
            Dim story = form.PrintWorkBMSSSTAIR_C21_1_E1().Rows(0)
            Assert.Equal({"餐廳、教室", "B1、D11", "住宅", "H2"},
                         {story("BMSSTAIR_USAGE_CODE1_DESC"), story("BMSSTAIR_USAGE_CODE1"), story("BMSSTAIR_USAGE_CODE1_DESC_OLD"), story("BMSSTAIR_USAGE_CODE1_OLD")})
            ' The part torn down: code, height and area.
            Assert.Equal({"屋頂突出物", "3.5", "12.5"},
                         {story("BMSSTAIR_STORY_CODE_TEAR"), story("BMSSTAIR_STORY_HEIGHT_TEAR"), story("BMSSTAIR_STORY_AREA_TEAR")})
        End Using
    End Sub

    <Fact>
    Public Sub StoryTotalsSumTheRoundedValues()
        ' K2 serves as the case with no stories and no memos.
        Using form = NewForm("K1"), empty = NewForm("K2")
            Dim rows = form.PrintWorkBMSSSTAIR_I40_17().Rows
            Assert.Equal(3, rows.Count)
            ' Skip(2) passes over the key and label columns that the total row fills with K1 and
            ' 總計.
            Assert.Equal({"10", "3.12", "地上一層", "8", "0.00", "屋頂突出物", "12.5", "3.5"}, rows(0).ItemArray.Skip(2).Take(8).Cast(Of String)())
            Assert.Equal("B-1:餐廳" & vbCrLf & "D-1:教室" & vbCrLf, rows(0)("BMSSTAIR_USAGE_CODE1_DESC"))
            ' In the total row, the numbers carry two decimals (12.5 becomes 12.50) and the
            ' description columns are "". Every column casts to String.
            Assert.Equal({"K1", "總計", "20.00", "3.12", "", "8.00", "0.00", "", "12.50", "3.50", ""}, rows(2).ItemArray.Cast(Of String)())
            ' A case with no stories gets no rows at all, not even a total row.
            Assert.Equal(0, empty.PrintWorkBMSSSTAIR_I40_17().Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub PublicUseIsAnUpperCaseY()
        Using form = NewForm("K1"), other = NewForm("K2")
            Assert.Equal("供公眾使用", form.PrintWorkBMSBASE_I40_17().Rows(0)("PUBLIC_CODE"))
            Assert.Equal("非供公眾使用", other.PrintWorkBMSBASE_I40_17().Rows(0)("PUBLIC_CODE"))
        End Using
    End Sub

    <Fact>
    Public Sub ACaseWithoutMemosGetsOneEmptyMemoRow()
        Using form = NewForm("K1"), empty = NewForm("K2")
            Assert.Equal({"第一則備註", "第二則備註"}, form.PrintWorkBMSMEMO_C21_1_E1().Rows.Cast(Of DataRow)().Select(Function(r) r("DESE")))
            ' A case with no memos still gets one row with DESE "", so a memo band has a row to
            ' print.
            Assert.Equal({""}, empty.PrintWorkBMSMEMO_I40_17().Rows.Cast(Of DataRow)().Select(Function(r) r("DESE")))
        End Using
    End Sub
End Class
