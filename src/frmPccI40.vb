' Runs one job chosen by a control text file read at startup, then closes without ever showing the
' form. The file's slash-separated fields select the job and supply its inputs. Mode "1" fills
' "#FLD_name#" placeholders in every sheet of an .xls template with values from a one-row table
' and saves the result as a new workbook. Mode "2" first sends the Base64 text of a second data
' file to a web service to get a code. It then decodes that same file as JSON, turns each answer
' into marks in a 76-column row, and has FastReport render the report to an image that Explorer
' opens. Form fields s_0 to s_4, code1128 and fsetSclData carry values between these steps, so
' Form1_Load must set them before either button handler runs.
Imports System.IO
Imports System.Text
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports Newtonsoft
Imports FastReport

Public Class frmPccI40

    ''' <summary>
    ''' Holds the table most recently built by either PrintWork overload; Button1_Click and
    ''' Button2_Click each overwrite it before use.
    ''' </summary>
    Private PrintTableWork As DataTable
    Dim FData As New List(Of setSclData)
    Dim fsetSclData As New setSclData

    ''' <summary>
    ''' The five fields of the control file split on "/": s_0 picks the job, s_1 and s_2 fill the
    ''' Excel row, and s_3 and s_4 go into the web service query.
    ''' </summary>
    Dim s_0, s_1, s_2, s_3, s_4 As String '化為單字

    ''' <summary>
    ''' The code returned by GetCODE128; Nothing until Form1_Load sets it in mode "2".
    ''' </summary>
    Dim code1128 As String


    ''' <summary>
    ''' Base folder for every file this form reads or writes: the control files, the FSRP templates
    ''' and the I40pdf output folder.
    ''' </summary>
    Dim SystemPath As String = Application.StartupPath



    '建造執照自主檢查表
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        '-----------------------------------------
        If File.Exists(SystemPath & "\FSRP\桃園市建造執照掛號自主檢查表.xls") Then
            ' Opened read-only; the template is never changed, and the filled copy is written to a
            ' separate file in I40pdf.
            Dim fs As FileStream = New FileStream(SystemPath & "\FSRP\桃園市建造執照掛號自主檢查表.xls", FileMode.Open, FileAccess.Read)
            ' HSSFWorkbook reads the whole workbook into memory and only accepts the older binary
            ' .xls format, so the template must not be saved as .xlsx.
            Dim workbook = New HSSFWorkbook(fs)
            Dim drData As DataRow
            ' The Integer argument selects the PrintWork overload that builds the three-column
            ' table; its single row, Rows(0), supplies every replacement value. If PrintWork fails
            ' it returns Nothing, this line throws, and Form1_Load's Catch shows the error.
            PrintTableWork = PrintWork(1)
            drData = PrintTableWork.Rows(0)
            '-----------------------------------------
            For sNoSheet As Integer = 0 To workbook.NumberOfSheets - 1
                Dim sheet = CType(workbook.GetSheetAt(sNoSheet), HSSFSheet)
                MergeSheetData(sheet, drData)
            Next
            '-----------------------------------------
            Dim NewFile As FileStream = New FileStream(SystemPath & "\I40pdf\NewExcel_I40.xls", FileMode.Create)
            ' FileMode.Create overwrites the output of any earlier run; the I40pdf folder it
            ' writes into is created by Form1_Load.
            workbook.Write(NewFile)
            workbook = Nothing
            NewFile.Close()
            ' The template stream stays open until the copy is written and is closed only after
            ' that.
            fs.Close()
            MsgBox("執行完成!")
        End If
        '-----------------------------------------
    End Sub

    ''' <summary>
    ''' Scans each cell of the sheet and, for each column of drData's table, looks for the text
    ''' "#FLD_&lt;column name&gt;#". The first column whose placeholder appears in a cell has it
    ''' swapped for that row's value.
    ''' </summary>
    Private Sub MergeSheetData(ByRef sheet As HSSFSheet, drData As DataRow)
        Dim sCellIsNothing As Boolean
        ' GetRow returns Nothing for rows that were never written in the template; the check below
        ' skips them.
        For rowNo As Integer = sheet.FirstRowNum To sheet.LastRowNum
            Dim rowTmp = CType(sheet.GetRow(rowNo), HSSFRow)
            sCellIsNothing = IsNothing(rowTmp)
            If sCellIsNothing = True Then
                ' Row不存在的，略過，以避免編式時發生錯誤
            Else
                ' NPOI's LastCellNum is one past the last cell index, so the final pass finds no
                ' cell, and the IsNothing test below skips it.
                For cellNo As Integer = rowTmp.FirstCellNum To rowTmp.LastCellNum
                    ' Columns are tried in table order: 起造人, 申請基地, g.
                    For Each col As DataColumn In drData.Table.Columns
                        Try
                            ' For column "g" this gives "#FLD_g#". A cell reading "A #FLD_g#"
                            ' becomes "A V", because SetJOSNDataGrid stores "V" in that column.
                            Dim fldName As String = String.Format("#FLD_{0}#", col.ColumnName)
                            '-------------------------------------
                            '-------------------------------------
                            If IsNothing(rowTmp.GetCell(cellNo)) = False Then
                                ' Reading StringCellValue from a numeric or formula cell throws;
                                ' the empty Catch then moves on, so such cells are left unchanged.
                                Dim myfldName As String = rowTmp.GetCell(cellNo).StringCellValue
                                If myfldName.Contains(fldName) Then
                                    Dim cellValue As String
                                    cellValue = rowTmp.GetCell(cellNo).StringCellValue
                                    ' Replace swaps every occurrence of this one placeholder in
                                    ' the cell; the new text is written back into the same cell
                                    ' object.
                                    rowTmp.GetCell(cellNo).SetCellValue(cellValue.Replace(fldName, drData.Item(col.ColumnName)))
                                    ' This leaves only the column loop. A cell holding
                                    ' placeholders for two different columns has only the first
                                    ' matching one replaced, and the other stays as literal text.
                                    Exit For
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the table for the Excel job by adding columns first and then the single row; Rows.Add
    ''' needs those columns to already exist. On error it shows the message and returns Nothing.
    ''' </summary>
    Public Function PrintWork(ByRef sPageNo As Integer) As DataTable

        Try
            Dim tblReturn As New DataTable
            SetDataGridPrivate(tblReturn)
            SetJOSNDataGrid(tblReturn, sPageNo)
            tblReturn.TableName = "CLSWORK_T" '--產生時，DataTable.TableName的設定，必須與報表中的設定相同
            Return tblReturn
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds three string columns; their names are exactly the keys used in the template's
    ''' "#FLD_name#" placeholders.
    ''' </summary>
    Public Sub SetDataGridPrivate(ByRef MyTable As DataTable)

        Dim Column1 As New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "起造人"
        Column1.MaxLength = 200
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "申請基地"
        Column1.MaxLength = 200
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "g"
        Column1.MaxLength = 200
        MyTable.Columns.Add(Column1)

    End Sub

    ''' <summary>
    ''' Adds the one data row. The values are positional, so their order must match the three
    ''' columns added by SetDataGridPrivate.
    ''' </summary>
    Public Sub SetJOSNDataGrid(ByRef MyTable As DataTable, ByRef sPageNo As Integer)

        ' Example: a control file of "1/A/B/x/y" gives 起造人 = "A", 申請基地 = "B", and g = "V".
        MyTable.Rows.Add(s_1, s_2, "V")

    End Sub

    ''' <summary>
    ''' Returned by the PrintDataGridView property; its type is what selects the DataGridView
    ''' overload of PrintWork, whose body does not read it.
    ''' </summary>
    Public sPrintDataGridView As DataGridView

    ''' <summary>
    ''' Runs the whole job during load. The form is hidden first and closed at the end, so normally
    ''' no window appears.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Hide()
        Try
            Dim s_all As String
            Dim myReader As StreamReader
            s_all = ""
            ' The control file must be in the startup folder; if it is missing, the constructor
            ' throws and the Catch below shows the message.
            myReader = New StreamReader(SystemPath & "\sampleSelfTest_I40.txt", Encoding.Default)
            Do Until myReader.EndOfStream = True
                ' Lines are joined with no separator, so a file split over several lines reads the
                ' same as one line; "1/A\n/B" becomes "1/A/B".
                s_all = s_all + myReader.ReadLine()
            Loop
            myReader.Close()
            '======================圖檔輸出地=========================
            Dim sPathllF As String = SystemPath & "\I40pdf"
            ' Made here so that both the Excel output and the report image have a folder to be
            ' written into.
            If System.IO.Directory.Exists(sPathllF) = False Then
                My.Computer.FileSystem.CreateDirectory(sPathllF)
            End If
            '=======================================================
            Dim s_arraySplit() = s_all.Split("/")
            ' Fewer than five "/"-separated parts makes the indexing below throw; the message is
            ' shown and no job runs.
            s_0 = s_arraySplit(0)
            s_1 = s_arraySplit(1)
            s_2 = s_arraySplit(2)
            s_3 = s_arraySplit(3)
            s_4 = s_arraySplit(4)
            ' Only "1" and "2" start a job; any other first field does nothing before the form
            ' closes.
            If s_0 = "1" Then
                Button1_Click(Nothing, Nothing)
            ElseIf s_0 = "2" Then
                ' The service must be called before Button2_Click, because
                ' SetJOSNDataGrid_CLSWork_T copies code1128 into the CODE392 column. A failed call
                ' returns Nothing after its message, and then no sheet is made.
                code1128 = GetCODE128()
                If code1128 IsNot Nothing Then Button2_Click(Nothing, Nothing)
            End If
            ' Close is reached for modes "1" and "2" and for any other value; in mode "2",
            ' Button2_Click has already called Close.
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    '審查表
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Try
            ' Passing a DataGridView selects the PrintWork overload that reads and decodes the
            ' JSON data file into the 76-column table.
            PrintTableWork = PrintWork(PrintDataGridView)
            '-------------------------
            Dim d As New DataSet
            ' If PrintWork returned Nothing, Tables.Add throws, and the Catch below shows the full
            ' exception.
            d.Tables.Add(PrintTableWork)
            '-------------------------
            Dim Report As New Report
            Report.Load(SystemPath & "\fsrp\sampleSelfTest_I40.frx")
            ' RegisterData exposes each table in the DataSet under its TableName. GetDataSource
            ' must therefore use the same name that PrintWork sets, "sampleSelfTest", or it
            ' returns Nothing and the next call throws.
            Report.RegisterData(d)
            Report.GetDataSource("sampleSelfTest").Enabled = True
            ' Prepare builds the report pages from the registered data; Export only works on a
            ' prepared report.
            Report.Prepare()
            '-------------------------
            Dim export As New FastReport.Export.Image.ImageExport
            ' Resolution is in dots per inch; a higher value gives a larger, sharper image.
            export.Resolution = 250
            ' Writes into the I40pdf folder created at load and replaces any image left by an
            ' earlier run.
            Report.Export(export, SystemPath & "\I40pdf\sampleSelfTest_I40.png")
            Report.Dispose()
            d = Nothing
            ' Close only starts closing the form; the rest of this handler still runs, so the
            ' image is still opened.
            Me.Close()
            ' Starting explorer with a file path opens that file in the program Windows associates
            ' with its type.
            Shell("explorer """ & SystemPath & "\I40pdf\sampleSelfTest_I40.png""", AppWinStyle.NormalFocus)
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Read-only access to sPrintDataGridView, used as the argument that picks the PrintWork
    ''' overload.
    ''' </summary>
    Public ReadOnly Property PrintDataGridView() As DataGridView
        Get
            Return sPrintDataGridView
        End Get
    End Property

    ''' <summary>
    ''' Turns the Base64 text of the data file into a UTF-8 string. The literal "A===" returns an
    ''' empty string without being decoded.
    ''' </summary>
    Private Function GetBase64(sText As String) As String
        If sText = "A===" Then
            GetBase64 = ""
        Else
            ' Text that is not valid Base64 makes FromBase64String throw; nothing here catches it,
            ' so the exception reaches the caller.
            Dim myByte As Byte() = Convert.FromBase64String(sText)
            Dim myText As String = Encoding.UTF8.GetString(myByte)
            GetBase64 = myText
        End If
    End Function

    ''' <summary>
    ''' Turns a "Y"/"N" answer into three cells, exactly one of which is "V". "Y" marks the first,
    ''' "N" the second, and any other value the third. All three outputs are set every time, so the
    ''' shared variables never carry over an old mark.
    ''' </summary>
    Private Sub Get_A011(sMO As String, ByRef sMO1 As String, ByRef sMO2 As String, ByRef sMO3 As String)
        If sMO = "Y" Then
            sMO1 = "V"
            sMO2 = ""
            sMO3 = ""
        ElseIf sMO = "N" Then
            sMO1 = ""
            sMO2 = "V"
            sMO3 = ""
        Else
            sMO1 = ""
            sMO2 = ""
            sMO3 = "V"
        End If
    End Sub

    ''' <summary>
    ''' Sets a pair of filled and empty boxes for "Y" or "N". Any other value leaves both outputs
    ''' unchanged, so they keep whatever the caller passed in.
    ''' </summary>
    Private Sub Get_A012(sMO As String, ByRef sMO1 As String, ByRef sMO2 As String)
        If sMO = "Y" Then
            sMO1 = "■"
            sMO2 = "□"
        ElseIf sMO = "N" Then
            sMO1 = "□"
            sMO2 = "■"
        End If
    End Sub

    ''' <summary>
    ''' Writes a yes/no pair as one string with the chosen box filled. Values other than "Y" or "N"
    ''' leave sMO1 unchanged.
    ''' </summary>
    Private Sub Get_A012_NAME(sMO As String, ByRef sMO1 As String)
        If sMO = "Y" Then
            sMO1 = "■是   □否"
        ElseIf sMO = "N" Then
            sMO1 = "□是   ■否"
        End If
    End Sub

    ''' <summary>
    ''' "Y" and "N" set sMO1 to a box. Any other value clears it, so no mark is shown.
    ''' </summary>
    Private Sub Get_C(sMO As String, ByRef sMO1 As String)
        If sMO = "Y" Then
            sMO1 = "■"
        ElseIf sMO = "N" Then
            sMO1 = "□"
        Else
            sMO1 = ""
        End If
    End Sub

    ''' <summary>
    ''' Holds one sheet's values before they become a table row. Each field is the column name
    ''' prefixed with F, except FCODE39_1, which goes into column CODE392.
    ''' </summary>
    Public Class setSclData
        Public FSCD_NO As String = "" '编号
        Public FSCD_SEQ As String = ""
        Public FREG_KIND As String = ""
        Public FP01_NAME As String = "" '姓名
        Public FCTC_NUM As String = ""
        Public FADDR_DES As String = ""
        Public FLAND_DES As String = ""
        Public FCODE_L1_Y As String = ""
        Public FCODE_L1_N As String = ""
        Public FCODE_L1_NN As String = ""
        Public FCODE_L2_Y As String = ""
        Public FCODE_L2_N As String = ""
        Public FCODE_L2_NN As String = ""
        Public FCODE_L3_Y As String = ""
        Public FCODE_L3_N As String = ""
        Public FCODE_L3_NN As String = ""
        Public FCODE_L4_Y As String = ""
        Public FCODE_L4_N As String = ""
        Public FCODE_L4_NN As String = ""
        Public FCODE_L5_Y As String = ""
        Public FCODE_L5_N As String = ""
        Public FCODE_L5_NN As String = ""
        Public FCODE_L6_Y As String = ""
        Public FCODE_L6_N As String = ""
        Public FCODE_L6_NN As String = ""
        Public FCODE_L7_Y As String = ""
        Public FCODE_L7_N As String = ""
        Public FCODE_L7_NN As String = ""
        Public FCODE_L8_Y As String = ""
        Public FCODE_L8_N As String = ""
        Public FCODE_L8_NN As String = ""
        Public FCODE_L9_Y As String = ""
        Public FCODE_L9_N As String = ""
        Public FCODE_L9_NN As String = ""
        Public FCODE_L10_Y As String = ""
        Public FCODE_L10_N As String = ""
        Public FCODE_L10_NN As String = ""
        Public FCODE_R1_Y As String = ""
        Public FCODE_R1_N As String = ""
        Public FCODE_R1_NN As String = ""
        Public FCODE_R2_Y As String = ""
        Public FCODE_R2_N As String = ""
        Public FCODE_R2_NN As String = ""
        Public FCODE_R3_Y As String = ""
        Public FCODE_R3_N As String = ""
        Public FCODE_R3_NN As String = ""
        Public FCODE_R4_Y As String = ""
        Public FCODE_R4_N As String = ""
        Public FCODE_R4_NN As String = ""
        Public FCODE_R5_Y As String = ""
        Public FCODE_R5_N As String = ""
        Public FCODE_R5_NN As String = ""
        Public FCODE_R6_Y As String = ""
        Public FCODE_R6_N As String = ""
        Public FCODE_R6_NN As String = ""
        Public FCODE_R7_Y As String = ""
        Public FCODE_R7_N As String = ""
        Public FCODE_R7_NN As String = ""
        Public FCODE_R8_Y As String = ""
        Public FCODE_R8_N As String = ""
        Public FCODE_R8_NN As String = ""
        Public FCODE_R9_Y As String = ""
        Public FCODE_R9_N As String = ""
        Public FCODE_R9_NN As String = ""
        Public FCODE_C1 As String = ""
        Public FCODE_C2 As String = ""
        Public FCODE_C3 As String = ""
        Public FCODE_C4 As String = ""
        Public FCODE_C5 As String = ""
        ''' <summary>
        ''' Set through Get_C, so it is always "■", "□" or "", which fits the one-character CHECK_YN
        ''' column.
        ''' </summary>
        Public FCODE_Check_YN As String = ""
        ''' <summary>
        ''' Copied from code1128, the code returned by the web service, not from the JSON.
        ''' </summary>
        Public FCODE39 As String = ""
        Public FCODE39_1 As String = ""
        Public FP02_NAME As String = ""
        Public FP02_TEL As String = ""
        Public FCONT_NAME As String = ""
        Public FBMSBASE_LICLINK_1 As String = ""
    End Class

    ''' <summary>
    ''' Builds the report's table by adding columns first and then the single row parsed from the
    ''' JSON file. On any error, including a bad file or bad JSON, it shows the message and returns
    ''' Nothing.
    ''' </summary>
    Public Function PrintWork(ByRef DataGrid As DataGridView) As DataTable

        Try
            Dim tblReturn As New DataTable
            ' Columns must be added before the row, because Rows.Add maps values by position onto
            ' existing columns.
            SetDataGridPrivate_CLSWork_T(tblReturn)
            SetJOSNDataGrid_CLSWork_T(tblReturn)
            ' Must equal the name passed to GetDataSource in Button2_Click.
            tblReturn.TableName = "sampleSelfTest"
            Return tblReturn
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds 76 string columns in a fixed order: 7 text fields, 30 L marks, 27 R marks, 5 C lines, 2
    ''' codes, 4 contact fields, and CHECK_YN. SetJOSNDataGrid_CLSWork_T supplies values in exactly
    ''' this order.
    ''' </summary>
    Public Sub SetDataGridPrivate_CLSWork_T(ByRef MyTable As DataTable)

        Dim Column1 As New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "SCD_NO"
        ' DataTable enforces MaxLength on string columns: a longer value makes Rows.Add throw, and
        ' PrintWork's Catch reports it.
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "SCD_SEQ"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "REG_KIND"
        Column1.MaxLength = 30
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "P01_NAME"
        Column1.MaxLength = 250
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CTC_NUM"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "ADDR_DES"
        Column1.MaxLength = 250
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "LAND_DES"
        Column1.MaxLength = 200
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L1_Y"
        ' Mark columns hold "V" or "", so a length of 5 is enough.
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L1_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L1_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L2_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L2_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L2_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L3_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L3_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L3_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L4_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L4_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L4_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L5_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L5_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L5_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L6_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L6_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L6_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L7_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L7_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L7_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L8_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L8_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L8_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L9_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L9_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L9_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L10_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L10_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_L10_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R1_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R1_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R1_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R2_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R2_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R2_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R3_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R3_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R3_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R4_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R4_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R4_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R5_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R5_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R5_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R6_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R6_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R6_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R7_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R7_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R7_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R8_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R8_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R8_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn '-------設定表格欄位
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R9_Y"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R9_N"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_R9_NN"
        Column1.MaxLength = 5
        MyTable.Columns.Add(Column1)

        ' Holds a box plus its label, such as "■" followed by the four-character label for C_1,
        ' which is 5 characters and within 20.
        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_C1"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_C2"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_C3"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_C4"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE_C5"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CODE39"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        ' Receives FCODE39_1, the service code. A response longer than 20 characters, including
        ' any trailing line break, makes Rows.Add throw.
        Column1.ColumnName = "CODE392"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "P02_NAME"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "P02_TEL"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "CONT_NAME"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        Column1.ColumnName = "BMSBASE_LICLINK_1"
        Column1.MaxLength = 20
        MyTable.Columns.Add(Column1)

        Column1 = New DataColumn
        Column1.DataType = System.Type.GetType("System.String")
        ' One character is enough because Get_C only ever produces "■", "□" or "".
        Column1.ColumnName = "CHECK_YN"
        Column1.MaxLength = 1
        MyTable.Columns.Add(Column1)

    End Sub

    ''' <summary>
    ''' Reads the Base64 data file, decodes it to a JSON object, fills every field of fsetSclData,
    ''' and adds those values as the table's only row. Every field is assigned on each call, so
    ''' nothing is left over from an earlier run in the shared fsetSclData.
    ''' </summary>
    Public Sub SetJOSNDataGrid_CLSWork_T(ByRef MyTable As DataTable)

        '---JSON轉成資料集
        Dim s_all As String
        Dim myReader As StreamReader
        s_all = ""
        ' GetCODE128 sends this same file's raw text to the web service, so both steps work from
        ' identical data.
        myReader = New StreamReader(SystemPath & "\sampleSelfTest_I40_D.txt", Encoding.Default)
        Do Until myReader.EndOfStream = True
            s_all = s_all + myReader.ReadLine()
        Loop
        myReader.Close()
        Dim s_MO1, s_MO2, s_MO3 As String
        s_MO1 = ""
        s_MO2 = ""
        s_MO3 = ""
        ' GetBase64 decodes the file text before parsing. Bad Base64 or JSON throws out of this
        ' method into PrintWork's Catch; so does an empty result, because jsonRoot is then
        ' Nothing.
        Dim jsonRoot As Json.Linq.JObject = Json.JsonConvert.DeserializeObject(GetBase64(s_all))
        '--------------------------------------------------------------------
        fsetSclData.FSCD_NO = jsonRoot("SCD_NO")
        fsetSclData.FSCD_SEQ = jsonRoot("SCD_SEQ")
        fsetSclData.FREG_KIND = jsonRoot("REG_KIND")
        fsetSclData.FP01_NAME = jsonRoot("P01_NAME")
        fsetSclData.FCTC_NUM = jsonRoot("CTC_NUM")
        fsetSclData.FADDR_DES = jsonRoot("ADDR_DES")
        fsetSclData.FLAND_DES = jsonRoot("LAND_DES")
        ' Example: L_1 = "N" gives L1_Y = "", L1_N = "V", and L1_NN = "". A missing L_1 gives the
        ' "V" in L1_NN.
        Get_A011(jsonRoot("L_1"), s_MO1, s_MO2, s_MO3)
        fsetSclData.FCODE_L1_Y = s_MO1
        fsetSclData.FCODE_L1_N = s_MO2
        fsetSclData.FCODE_L1_NN = s_MO3

        Get_A011(jsonRoot("L_2"), s_MO1, s_MO2, s_MO3)
        fsetSclData.FCODE_L2_Y = s_MO1
        fsetSclData.FCODE_L2_N = s_MO2
        fsetSclData.FCODE_L2_NN = s_MO3

        Get_A011(jsonRoot("L_3"), s_MO1, s_MO2, s_MO3)
        fsetSclData.FCODE_L3_Y = s_MO1
        fsetSclData.FCODE_L3_N = s_MO2
        fsetSclData.FCODE_L3_NN = s_MO3

        Get_A011(jsonRoot("L_4"), s_MO1, s_MO2, s_MO3)
        fsetSclData.FCODE_L4_Y = s_MO1
        fsetSclData.FCODE_L4_N = s_MO2
        fsetSclData.FCODE_L4_NN = s_MO3

        Get_A011(jsonRoot("L_5"), s_MO1, s_MO2, s_MO3)
        fsetSclData.FCODE_L5_Y = s_MO1
        fsetSclData.FCODE_L5_N = s_MO2
        fsetSclData.FCODE_L5_NN = s_MO3

        Get_A011(jsonRoot("L_6"), s_MO1, s_MO2, s_MO3)
        fsetSclData.FCODE_L6_Y = s_MO1
        fsetSclData.FCODE_L6_N = s_MO2
        fsetSclData.FCODE_L6_NN = s_MO3

        Get_A011(jsonRoot("L_7"), s_MO1, s_MO2, s_MO3)
        fsetSclData.FCODE_L7_Y = s_MO1
        fsetSclData.FCODE_L7_N = s_MO2
        fsetSclData.FCODE_L7_NN = s_MO3

        Get_A011(jsonRoot("L_8"), s_MO1, s_MO2, s_MO3)
        fsetSclData.FCODE_L8_Y = s_MO1
        fsetSclData.FCODE_L8_N = s_MO2
        fsetSclData.FCODE_L8_NN = s_MO3

        Get_A011(jsonRoot("L_9"), s_MO1, s_MO2, s_MO3)
        fsetSclData.FCODE_L9_Y = s_MO1
        fsetSclData.FCODE_L9_N = s_MO2
        fsetSclData.FCODE_L9_NN = s_MO3

        Get_A011(jsonRoot("L_10"), s_MO1, s_MO2, s_MO3)
        fsetSclData.FCODE_L10_Y = s_MO1
        fsetSclData.FCODE_L10_N = s_MO2
        fsetSclData.FCODE_L10_NN = s_MO3

        ' The R rows are never read from the JSON; each is set to an empty string, so those
        ' columns print blank.
        fsetSclData.FCODE_R1_Y = ""
        fsetSclData.FCODE_R1_N = ""
        fsetSclData.FCODE_R1_NN = ""

        fsetSclData.FCODE_R2_Y = ""
        fsetSclData.FCODE_R2_N = ""
        fsetSclData.FCODE_R2_NN = ""

        fsetSclData.FCODE_R3_Y = ""
        fsetSclData.FCODE_R3_N = ""
        fsetSclData.FCODE_R3_NN = ""

        fsetSclData.FCODE_R4_Y = ""
        fsetSclData.FCODE_R4_N = ""
        fsetSclData.FCODE_R4_NN = ""

        fsetSclData.FCODE_R5_Y = ""
        fsetSclData.FCODE_R5_N = ""
        fsetSclData.FCODE_R5_NN = ""

        fsetSclData.FCODE_R6_Y = ""
        fsetSclData.FCODE_R6_N = ""
        fsetSclData.FCODE_R6_NN = ""

        fsetSclData.FCODE_R7_Y = ""
        fsetSclData.FCODE_R7_N = ""
        fsetSclData.FCODE_R7_NN = ""

        fsetSclData.FCODE_R8_Y = ""
        fsetSclData.FCODE_R8_N = ""
        fsetSclData.FCODE_R8_NN = ""

        fsetSclData.FCODE_R9_Y = ""
        fsetSclData.FCODE_R9_N = ""
        fsetSclData.FCODE_R9_NN = ""


        ' s_MO1 is shared across all these calls, but Get_C sets it every time, so a missing or
        ' other C_ value gives no mark rather than the previous one.
        Get_C(jsonRoot("C_1"), s_MO1)
        ' Example: C_1 = "Y" gives "■" followed by the label, "N" gives "□" followed by the label,
        ' and any other value gives the label alone.
        fsetSclData.FCODE_C1 = s_MO1 & "拆除執照"

        Get_C(jsonRoot("C_2"), s_MO1)
        fsetSclData.FCODE_C2 = s_MO1 & "室內裝修"

        Get_C(jsonRoot("C_3"), s_MO1)
        fsetSclData.FCODE_C3 = s_MO1 & "變更使用者"

        Get_C(jsonRoot("C_4"), s_MO1)
        fsetSclData.FCODE_C4 = s_MO1 & "變更起造人"

        Get_C(jsonRoot("C_5"), s_MO1)
        fsetSclData.FCODE_C5 = s_MO1 & "山坡地雜項執照"

        ' Check_YN uses the same Y/N mapping but has no label, so the column holds just the box or
        ' nothing.
        Get_C(jsonRoot("Check_YN"), s_MO1)
        fsetSclData.FCODE_Check_YN = s_MO1

        ' CODE39 comes from the JSON and is a separate value from the service code placed in
        ' FCODE39_1.
        fsetSclData.FCODE39 = jsonRoot("CODE39")
        fsetSclData.FP02_NAME = jsonRoot("P02_NAME")
        fsetSclData.FP02_TEL = jsonRoot("P02_TEL")
        fsetSclData.FCONT_NAME = jsonRoot("CONT_NAME")
        fsetSclData.FBMSBASE_LICLINK_1 = jsonRoot("BMSBASE_LICLINK_1")

        ' code1128 is set only by Form1_Load in mode "2". If Button2 is clicked by hand, it is
        ' Nothing here.
        fsetSclData.FCODE39_1 = code1128

        ' Values are positional and must follow the column order built by
        ' SetDataGridPrivate_CLSWork_T; moving one argument shifts every later value into the
        ' wrong column.
        MyTable.Rows.Add(fsetSclData.FSCD_NO, fsetSclData.FSCD_SEQ, fsetSclData.FREG_KIND, fsetSclData.FP01_NAME, fsetSclData.FCTC_NUM, fsetSclData.FADDR_DES, fsetSclData.FLAND_DES,
                         fsetSclData.FCODE_L1_Y, fsetSclData.FCODE_L1_N, fsetSclData.FCODE_L1_NN,
                         fsetSclData.FCODE_L2_Y, fsetSclData.FCODE_L2_N, fsetSclData.FCODE_L2_NN,
                         fsetSclData.FCODE_L3_Y, fsetSclData.FCODE_L3_N, fsetSclData.FCODE_L3_NN,
                         fsetSclData.FCODE_L4_Y, fsetSclData.FCODE_L4_N, fsetSclData.FCODE_L4_NN,
                         fsetSclData.FCODE_L5_Y, fsetSclData.FCODE_L5_N, fsetSclData.FCODE_L5_NN,
                         fsetSclData.FCODE_L6_Y, fsetSclData.FCODE_L6_N, fsetSclData.FCODE_L6_NN,
                         fsetSclData.FCODE_L7_Y, fsetSclData.FCODE_L7_N, fsetSclData.FCODE_L7_NN,
                         fsetSclData.FCODE_L8_Y, fsetSclData.FCODE_L8_N, fsetSclData.FCODE_L8_NN,
                         fsetSclData.FCODE_L9_Y, fsetSclData.FCODE_L9_N, fsetSclData.FCODE_L9_NN,
                         fsetSclData.FCODE_L10_Y, fsetSclData.FCODE_L10_N, fsetSclData.FCODE_L10_NN,
                         fsetSclData.FCODE_R1_Y, fsetSclData.FCODE_R1_N, fsetSclData.FCODE_R1_NN,
                         fsetSclData.FCODE_R2_Y, fsetSclData.FCODE_R2_N, fsetSclData.FCODE_R2_NN,
                         fsetSclData.FCODE_R3_Y, fsetSclData.FCODE_R3_N, fsetSclData.FCODE_R3_NN,
                         fsetSclData.FCODE_R4_Y, fsetSclData.FCODE_R4_N, fsetSclData.FCODE_R4_NN,
                         fsetSclData.FCODE_R5_Y, fsetSclData.FCODE_R5_N, fsetSclData.FCODE_R5_NN,
                         fsetSclData.FCODE_R6_Y, fsetSclData.FCODE_R6_N, fsetSclData.FCODE_R6_NN,
                         fsetSclData.FCODE_R7_Y, fsetSclData.FCODE_R7_N, fsetSclData.FCODE_R7_NN,
                         fsetSclData.FCODE_R8_Y, fsetSclData.FCODE_R8_N, fsetSclData.FCODE_R8_NN,
                         fsetSclData.FCODE_R9_Y, fsetSclData.FCODE_R9_N, fsetSclData.FCODE_R9_NN,
                         fsetSclData.FCODE_C1, fsetSclData.FCODE_C2, fsetSclData.FCODE_C3, fsetSclData.FCODE_C4, fsetSclData.FCODE_C5,
                         fsetSclData.FCODE39, fsetSclData.FCODE39_1,
                         fsetSclData.FP02_NAME, fsetSclData.FP02_TEL, fsetSclData.FCONT_NAME, fsetSclData.FBMSBASE_LICLINK_1, fsetSclData.FCODE_Check_YN)

    End Sub

    '-----------------------------
    '開單時，先向市政府取一組Code39
    Private Function GetCODE128() As String
        ' Sends the data file to the web service and returns the response body as the code. Any
        ' failure, including a network error or an HTTP error status, shows the exception and
        ' returns Nothing, and Form1_Load then skips the report.
        Try
            Dim myReader As StreamReader
            Dim s_all As String
            s_all = ""
            ' The file text is sent still Base64-encoded; only the report step decodes it.
            myReader = New StreamReader(SystemPath & "\sampleSelfTest_I40_D.txt", Encoding.Default)
            Do Until myReader.EndOfStream = True
                s_all = s_all + myReader.ReadLine()
            Loop
            myReader.Close()
            Dim client As New System.Net.WebClient()
            'datatext為整串Base64
            'arccheck為 *3 Left  '*所代表的字
            Dim myUrl As String = "http://building.tycg.gov.tw/docupload/docimp?index_key=" & s_3 & "&datatext=" & System.Web.HttpUtility.UrlEncode(s_all) & "&arccheck=" & s_4
            ' Only the data text is URL-encoded; s_3 and s_4 are inserted as they are, so they
            ' must already be valid in a query string. DownloadData sends a GET request and throws
            ' on an error status.
            Dim Bytes() As Byte = client.DownloadData(myUrl)
            client.Dispose()
            ' The whole body is decoded as UTF-8 and kept as it is, with nothing trimmed. Any
            ' whitespace it contains goes into the CODE392 column and counts toward its
            ' 20-character limit.
            Dim Code39 As String = Encoding.GetEncoding("UTF-8").GetString(Bytes, 0, Bytes.Length)
            GetCODE128 = Code39
        Catch ex As Exception
            ' After this message the function ends without assigning a result, so it returns
            ' Nothing.
            MessageBox.Show(ex.ToString)
        End Try
    End Function
    '----------------------------

End Class
