' Fills a building-permit self-check form from text files beside the executable, then saves it as
' an Excel workbook or as a PNG image and closes. On load, a slash-separated control file picks
' the mode. Mode "1" builds a three-column table and writes its values into "#FLD_name#"
' placeholders of an Excel template through NPOI. Mode "2" first fetches a barcode string from a
' web service. It then builds a 76-column table from a Base64-encoded JSON file and renders it
' through a FastReport template. Each table is built in two steps that must agree on column order,
' because the row values are assigned by position.
Imports System.IO
Imports System.Security.Cryptography
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util
Imports NPOI.HPSF
Imports NPOI.POIFS
Imports NPOI.Util
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web


Public Class frmPccI30
    ''' <summary>
    ''' Holds the table most recently built by a PrintWork overload. Each button handler replaces it
    ''' before reading from it.
    ''' </summary>
    Dim PrintTableWork As DataTable
    Dim FData As New List(Of setSclData)
    ''' <summary>
    ''' One shared record that SetJOSNDataGrid_CLSWork_T overwrites field by field on each call and
    ''' then copies into the report row.
    ''' </summary>
    Dim fsetSclData As New setSclData
    ''' <summary>
    ''' Fields of the control file in file order. s_0 selects the mode, s_1 and s_2 fill the Excel
    ''' row, and s_3 and s_4 become query parameters in GetCODE128.
    ''' </summary>
    Dim s_0, s_1, s_2, s_3, s_4 As String
    ''' <summary>
    ''' Response text of GetCODE128, decoded as UTF-8. It stays Nothing until that call succeeds.
    ''' </summary>
    Dim code1128 As String
    ''' <summary>
    ''' Folder of the executable. Every template, input file and output path in this form is built
    ''' from it.
    ''' </summary>
    Dim SystemPath As String = Application.StartupPath
    Public sPrintDataGridView As DataGridView

    ''' <summary>
    ''' Button2_Click passes this value to PrintWork, and its type selects the overload that builds
    ''' the report table rather than the Excel one.
    ''' </summary>
    Public ReadOnly Property PrintDataGridView() As DataGridView
        Get
            Return sPrintDataGridView
        End Get
    End Property
    ''' <summary>
    ''' Flat holder with one string field per report column, each defaulting to "". The L and R
    ''' fields come in Y/N/NN triples, of which at most one carries a mark. The C fields hold a mark
    ''' followed by a fixed label.
    ''' </summary>
    Class setSclData
        Public FSCD_NO As String = ""
        Public FSCD_SEQ As String = ""
        Public FREG_KIND As String = ""
        Public FP01_NAME As String = ""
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
        '第二頁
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
        ''' <summary>
        ''' Each C field is written as the Get_C mark plus a label, so it is never empty once
        ''' filled.
        ''' </summary>
        Public FCODE_C1 As String = ""
        Public FCODE_C2 As String = ""
        Public FCODE_C3 As String = ""
        Public FCODE_C4 As String = ""
        Public FCODE_C5 As String = ""
        ''' <summary>
        ''' Holds the Check_YN mark alone, with no label, and feeds the one-character CHECK_YN
        ''' column.
        ''' </summary>
        Public FCODE_Check_YN As String = ""

        ''' <summary>
        ''' FCODE39 comes from the JSON file. FCODE39_1 comes from code1128, the web-service
        ''' response.
        ''' </summary>
        Public FCODE39 As String = ""
        Public FCODE39_1 As String = ""
        Public FP02_NAME As String = ""
        Public FP02_TEL As String = ""

        Public FCONT_NAME As String = ""
        Public FBMSBASE_LICLINK_1 As String = ""


    End Class
    ''' <summary>
    ''' Decodes Base64 text to bytes and reads them as UTF-8. Any input other than the one special
    ''' case must be valid Base64, or a FormatException reaches the caller.
    ''' </summary>
    Private Function GetBase64(ByVal sText As String) As String
        ' For this exact input, the method returns an empty string without calling
        ' Convert.FromBase64String.
        If sText = "A===" Then Return ""

        Dim data As Byte() = Convert.FromBase64String(sText)
        ' The bytes are read as UTF-8, so the text must have been UTF-8 before it was encoded.
        Dim decodedString As String = System.Text.Encoding.UTF8.GetString(data)
        Return decodedString
    End Function

    ''' <summary>
    ''' Turns one answer into three mutually exclusive columns (Y, N, other) and writes "V" into
    ''' exactly one while clearing the other two. Every branch sets all three outputs, so callers
    ''' can reuse the same variables for each item without stale marks. Example: "N" gives ("", "V",
    ''' ""), and "X" gives ("", "", "V").
    ''' </summary>
    Private Sub Get_A011(ByVal sMO As String, ByRef sMO1 As String, ByRef sMO2 As String, ByRef sMO3 As String)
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
    ''' "Y" gives a filled box then an empty box, and "N" the reverse. There is no Else branch, so
    ''' any other value leaves both outputs exactly as the caller passed them.
    ''' </summary>
    Private Sub Get_A012(ByVal sMO As String, ByRef sMO1 As String, ByRef sMO2 As String)
        If sMO = "Y" Then
            sMO1 = "■"
            sMO2 = "□"
        ElseIf sMO = "N" Then
            sMO1 = "□"
            sMO2 = "■"
        End If

    End Sub

    ''' <summary>
    ''' Writes both choices and their labels into one string, with the filled box on the chosen
    ''' side. Any value other than "Y" or "N" leaves the output as passed in.
    ''' </summary>
    Private Sub Get_A012_NAME(ByVal sMO As String, ByRef sMO1 As String)
        If sMO = "Y" Then
            sMO1 = "■是   □否"
        ElseIf sMO = "N" Then
            sMO1 = "□是   ■否"
        End If

    End Sub

    ''' <summary>
    ''' For any value other than "Y" or "N", the output is cleared, so no mark is shown.
    ''' </summary>
    Private Sub Get_C(ByVal sMO As String, ByRef sMO1 As String)
        ' A filled box means "Y" and an empty box means "N". Callers append a label after this
        ' mark.
        If sMO = "Y" Then
            sMO1 = "■"
        ElseIf sMO = "N" Then
            sMO1 = "□"
        Else
            sMO1 = ""
        End If

    End Sub
    ''' <summary>
    ''' Mode 1: fills the Excel template with the three-column table and saves a copy. If the
    ''' template is missing, the handler returns silently before opening anything. The template is
    ''' opened read-only, and the result goes to a separate file under i30pdf, which Form1_Load
    ''' creates before dispatching here.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim stream As FileStream
        Dim workBook As HSSFWorkbook
        If Not File.Exists(SystemPath & "\FSRP\新北市建造執照掛號自主檢查表.xls") Then Exit Sub

        '*******************************************************************

        stream = New FileStream(SystemPath & "\FSRP\新北市建造執照掛號自主檢查表.xls", FileMode.Open, FileAccess.Read)
        workBook = New HSSFWorkbook(stream)

        ' The Integer argument binds to the first PrintWork overload, whose CLSWORK_T table has
        ' one row holding s_1, s_2 and "V". Row 0 is that row.
        Me.PrintTableWork = PrintWork(1)

        Dim drData As DataRow
        drData = PrintTableWork.Rows(0)

        ' Every sheet is merged with the same row, so a placeholder that appears on several sheets
        ' gets the same value on each.
        For i As Integer = 0 To workBook.NumberOfSheets - 1
            Dim sheet = workBook.GetSheetAt(i)
            MergeSheetData(sheet, drData)
        Next

        '*******************************************************************

        Dim filer As FileStream = New FileStream(SystemPath & "\i30pdf\NewExcel_i30.xls", FileMode.Create)
        ' FileMode.Create replaces any earlier NewExcel_i30.xls. The writer is closed before the
        ' template stream, and the template file itself is never changed.
        workBook.Write(filer)
        workBook = Nothing
        filer.Close()

        stream.Close()
        MsgBox("執行完成!")

    End Sub

    ''' <summary>
    ''' Scans every existing cell of the sheet for "#FLD_&lt;column&gt;#" placeholders and replaces
    ''' them with that column's value from drData. Missing rows and cells are skipped. Cells without
    ''' a placeholder keep their text.
    ''' </summary>
    Private Sub MergeSheetData(ByRef sheet As HSSFSheet, ByVal drData As DataRow)

        For I As Integer = sheet.FirstRowNum To sheet.LastRowNum
            Dim dr = sheet.GetRow(I)
            If IsNothing(dr) Then Continue For

            ' NPOI's LastCellNum is one past the last cell index, so the final J finds no cell and
            ' is skipped at the check below.
            For J As Integer = dr.FirstCellNum To dr.LastCellNum
                For Each col As DataColumn In drData.Table.Columns
                    Try
                        ' Example: the column 起造人 gives the key "#FLD_起造人#", and a cell containing
                        ' it gets s_1 in its place.
                        Dim sKey = String.Format("#FLD_{0}#", col.ColumnName)
                        ' With no cell at J, this moves on to the next column. Each column then
                        ' repeats the same check for that empty position.
                        If IsNothing(dr.GetCell(J)) Then Continue For
                        Dim s = dr.GetCell(J).StringCellValue
                        If s.Contains(sKey) Then
                            ' Replace swaps every occurrence of this key in the cell. Exit For
                            ' then stops the column scan, so in a cell holding two different
                            ' placeholders only the first column's key is replaced. Example:
                            ' "#FLD_起造人# / #FLD_g#" becomes "<s_1> / #FLD_g#".
                            dr.GetCell(J).SetCellValue(dr.GetCell(J).StringCellValue.Replace(sKey, CStr(drData(col.ColumnName))))
                            Exit For
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Next
        Next

    End Sub


    ''' <summary>
    ''' Builds the Excel table in two steps: columns first, then the single row. On any exception,
    ''' it shows the message and falls out of the Function, so the caller receives Nothing.
    ''' </summary>
    Public Function PrintWork(ByRef sPageNo As Integer) As DataTable
        Try
            Dim MyTable As New DataTable
            SetDataGridPrivate(MyTable)
            SetJOSNDataGrid(MyTable, sPageNo)
            ' The name is only a label here. MergeSheetData matches placeholders by column name,
            ' not by table name.
            MyTable.TableName = "CLSWORK_T"
            Return MyTable
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' These column names become the placeholder keys "#FLD_起造人#", "#FLD_申請基地#" and "#FLD_g#" in
    ''' the template. Their order is the index order that SetJOSNDataGrid fills.
    ''' </summary>
    Public Sub SetDataGridPrivate(ByRef MyTable As DataTable)
        Dim MyColumn As DataColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "起造人"
        MyColumn.MaxLength = 200
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "申請基地"
        MyColumn.MaxLength = 200
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "g"
        MyColumn.MaxLength = 200
        MyTable.Columns.Add(MyColumn)

    End Sub
    ''' <summary>
    ''' Adds one row by position: column 0 gets s_1, column 1 gets s_2, and column 2 always gets
    ''' "V". Values longer than the 200-character limits are rejected by the table.
    ''' </summary>
    Public Sub SetJOSNDataGrid(ByRef MyTable As DataTable, ByRef sPageNo As Integer)
        Dim MyRow As DataRow

        MyRow = MyTable.NewRow
        MyRow(0) = s_1
        MyRow(1) = s_2
        MyRow(2) = "V"

        MyTable.Rows.Add(MyRow)

    End Sub

    ''' <summary>
    ''' Runs the whole job during Load, with no user interaction. It reads the control file, ensures
    ''' the output folder exists, dispatches on s_0 and then closes the form.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The form is hidden first and closed at the end, so it never stays on screen after a
        ' successful run.
        Me.Hide()
        Try


            Dim Files As String = ""
            ' The control file is read with Encoding.Default, the platform's default encoding. It
            ' must be saved in that encoding for s_1 and s_2 to come through intact.
            Dim sr As New StreamReader(SystemPath & "\sampleSelfTest_i30.txt", System.Text.Encoding.Default)

            While Not sr.EndOfStream
                ' ReadLine drops line breaks, so the lines are joined with no separator. Example:
                ' "1/A/B" and "/C/D" on two lines become "1/A/B/C/D".
                Files &= sr.ReadLine
            End While
            sr.Close()

            Dim newFolder = SystemPath & "\i30pdf"
            If Not IO.Directory.Exists(newFolder) Then
                My.Computer.FileSystem.CreateDirectory(newFolder)
            End If

            ' Example: "2/A/B/C/D" gives s_0 = "2", s_1 = "A", s_2 = "B", s_3 = "C" and s_4 = "D".
            ' With fewer than five parts, the indexing below raises IndexOutOfRangeException,
            ' which the Catch reports.
            Dim data = Files.Split("/"c)

            s_0 = data(0)
            s_1 = data(1)
            s_2 = data(2)
            s_3 = data(3)
            s_4 = data(4)
            ' Any other value of s_0 produces no output, and the form closes straight away.
            If s_0 = "1" Then
                Button1_Click(Nothing, Nothing)
            ElseIf s_0 = "2" Then
                ' The barcode must be fetched before Button2_Click runs. SetJOSNDataGrid_CLSWork_T
                ' copies code1128 into the CODE392 column while it builds the row. A failed call
                ' returns Nothing after its message, and then no sheet is made.
                code1128 = GetCODE128()
                If code1128 IsNot Nothing Then Button2_Click(Nothing, Nothing)
            End If

            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Mode 2: renders the report table through the FastReport template and saves it as a PNG under
    ''' i30pdf, replacing any earlier file. It then opens the PNG and reports any exception in full.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' The DataGridView argument selects the second overload, which returns the
            ' "sampleSelfTest" table. It returns Nothing if building that table failed.
            Me.PrintTableWork = PrintWork(Me.PrintDataGridView)

            Dim ds As New DataSet
            ' RegisterData takes the table through a DataSet. The table name must match the data
            ' source that the template looks up below.
            ds.Tables.Add(PrintTableWork)

            Dim report1 As New FastReport.Report
            report1.Load(SystemPath & "\fsrp\sampleSelfTest_I30.frx")
            report1.RegisterData(ds)
            ' The data source is enabled so that report bands bound to it receive the single row
            ' before Prepare lays out the pages.
            report1.GetDataSource("sampleSelfTest").Enabled = True
            report1.Prepare()
            Dim export1 As New FastReport.Export.Image.ImageExport()
            export1.Resolution = 250
            ' Resolution sets the pixel density of the exported image, which is written to a fixed
            ' path.
            report1.Export(export1, SystemPath & "\i30pdf\sampleSelfTest_i30.png")
            report1.Dispose()
            ds = Nothing

            ' Close only asks the form to close and does not end this method, so the Shell call
            ' still runs. The quotes keep the path whole if SystemPath contains spaces.
            Me.Close()
            Shell("explorer """ & SystemPath & "\i30pdf\sampleSelfTest_i30.png""", AppWinStyle.NormalFocus)

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the report table: it defines the columns, then fills the single row from the JSON
    ''' data file. Any exception shows its message and makes the caller receive Nothing.
    ''' </summary>
    Public Function PrintWork(ByRef DataGrid As DataGridView) As DataTable
        Try
            Dim MyTable As New DataTable
            SetDataGridPrivate_CLSWork_T(MyTable)
            SetJOSNDataGrid_CLSWork_T(MyTable)

            MyTable.TableName = "sampleSelfTest"
            Return MyTable
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Defines the 76 string columns of the report table, indices 0 to 75, in the exact order that
    ''' SetJOSNDataGrid_CLSWork_T assigns by position. MaxLength is enforced when a row value is
    ''' set, and a longer string raises an exception that PrintWork reports.
    ''' </summary>
    Public Sub SetDataGridPrivate_CLSWork_T(ByRef MyTable As DataTable)
        Dim MyColumn As DataColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "SCD_NO"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "SCD_SEQ"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "REG_KIND"
        MyColumn.MaxLength = 30
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "P01_NAME"
        MyColumn.MaxLength = 250
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CTC_NUM"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "ADDR_DES"
        MyColumn.MaxLength = 250
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "LAND_DES"
        MyColumn.MaxLength = 200
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L1_Y"
        ' The triple columns are limited to 5 characters. Get_A011 writes only "V" or "" into
        ' them.
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L1_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L1_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L2_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L2_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L2_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L3_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L3_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L3_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L4_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L4_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L4_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L5_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L5_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L5_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L6_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L6_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L6_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L7_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L7_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L7_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L8_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L8_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L8_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L9_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L9_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L9_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        '第2個欄位格

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L10_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L10_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_L10_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        '第2頁
        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R1_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R1_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R1_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R2_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R2_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R2_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R3_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R3_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R3_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)
        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R4_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R4_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R4_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R5_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R5_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R5_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R6_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R6_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R6_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R7_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R7_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R7_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R8_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R8_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R8_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R9_Y"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R9_N"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_R9_NN"
        MyColumn.MaxLength = 5
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        ' Mark plus label must fit in 20 characters. Example: "■" + "山坡地雜項執照" is 1 + 7 = 8
        ' characters.
        MyColumn.ColumnName = "CODE_C1"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_C2"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_C3"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_C4"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE_C5"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CODE39"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        ' Index 70 receives code1128, so the web-service response must be at most 20 characters
        ' for the row to be accepted.
        MyColumn.ColumnName = "CODE392"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)


        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "P02_NAME"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "P02_TEL"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CONT_NAME"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "BMSBASE_LICLINK_1"
        MyColumn.MaxLength = 20
        MyTable.Columns.Add(MyColumn)

        MyColumn = New DataColumn()
        MyColumn.DataType = Type.GetType("System.String")
        MyColumn.ColumnName = "CHECK_YN"
        ' One character, enough for the single mark or the empty string that Get_C produces for
        ' Check_YN.
        MyColumn.MaxLength = 1
        MyTable.Columns.Add(MyColumn)
    End Sub
    ''' <summary>
    ''' Reads the data file, joins its lines, decodes it from Base64 and parses it as a JSON object.
    ''' It then fills fsetSclData from the JSON keys and copies every field into one new row by
    ''' position.
    ''' </summary>
    Public Sub SetJOSNDataGrid_CLSWork_T(ByRef MyTable As DataTable)
        Dim Files As String = ""
        Dim sr As New StreamReader(SystemPath & "\sampleSelfTest_i30_D.txt", System.Text.Encoding.Default)

        While Not sr.EndOfStream
            Files &= sr.ReadLine
        End While
        sr.Close()

        Dim MyRow As DataRow
        Dim mS_1, mS_2, mS_3 As String
        mS_1 = ""
        mS_2 = ""
        mS_3 = ""
        ' The decoded text must be a JSON object, because fields are read below by key.
        Dim JO As JObject = JsonConvert.DeserializeObject(GetBase64(Files))

        ' JObject key lookup is case-sensitive, so each key must appear in the JSON spelled
        ' exactly as written here.
        fsetSclData.FSCD_NO = CStr(JO("SCD_NO"))
        fsetSclData.FSCD_SEQ = CStr(JO("SCD_SEQ"))
        fsetSclData.FREG_KIND = CStr(JO("REG_KIND"))
        fsetSclData.FP01_NAME = CStr(JO("P01_NAME"))
        fsetSclData.FCTC_NUM = CStr(JO("CTC_NUM"))
        fsetSclData.FADDR_DES = CStr(JO("ADDR_DES"))
        fsetSclData.FLAND_DES = CStr(JO("LAND_DES"))
        ' L_1 to L_10 each become one Y/N/other triple. The mS_ variables are reused safely
        ' because Get_A011 overwrites all three on every call.
        Get_A011(CStr(JO("L_1")), mS_1, mS_2, mS_3)
        fsetSclData.FCODE_L1_Y = mS_1
        fsetSclData.FCODE_L1_N = mS_2
        fsetSclData.FCODE_L1_NN = mS_3

        Get_A011(CStr(JO("L_2")), mS_1, mS_2, mS_3)
        fsetSclData.FCODE_L2_Y = mS_1
        fsetSclData.FCODE_L2_N = mS_2
        fsetSclData.FCODE_L2_NN = mS_3

        Get_A011(CStr(JO("L_3")), mS_1, mS_2, mS_3)
        fsetSclData.FCODE_L3_Y = mS_1
        fsetSclData.FCODE_L3_N = mS_2
        fsetSclData.FCODE_L3_NN = mS_3

        Get_A011(CStr(JO("L_4")), mS_1, mS_2, mS_3)
        fsetSclData.FCODE_L4_Y = mS_1
        fsetSclData.FCODE_L4_N = mS_2
        fsetSclData.FCODE_L4_NN = mS_3

        Get_A011(CStr(JO("L_5")), mS_1, mS_2, mS_3)
        fsetSclData.FCODE_L5_Y = mS_1
        fsetSclData.FCODE_L5_N = mS_2
        fsetSclData.FCODE_L5_NN = mS_3

        Get_A011(CStr(JO("L_6")), mS_1, mS_2, mS_3)
        fsetSclData.FCODE_L6_Y = mS_1
        fsetSclData.FCODE_L6_N = mS_2
        fsetSclData.FCODE_L6_NN = mS_3

        Get_A011(CStr(JO("L_7")), mS_1, mS_2, mS_3)
        fsetSclData.FCODE_L7_Y = mS_1
        fsetSclData.FCODE_L7_N = mS_2
        fsetSclData.FCODE_L7_NN = mS_3

        Get_A011(CStr(JO("L_8")), mS_1, mS_2, mS_3)
        fsetSclData.FCODE_L8_Y = mS_1
        fsetSclData.FCODE_L8_N = mS_2
        fsetSclData.FCODE_L8_NN = mS_3

        Get_A011(CStr(JO("L_9")), mS_1, mS_2, mS_3)
        fsetSclData.FCODE_L9_Y = mS_1
        fsetSclData.FCODE_L9_N = mS_2
        fsetSclData.FCODE_L9_NN = mS_3

        Get_A011(CStr(JO("L_10")), mS_1, mS_2, mS_3)
        fsetSclData.FCODE_L10_Y = mS_1
        fsetSclData.FCODE_L10_N = mS_2
        fsetSclData.FCODE_L10_NN = mS_3
        '第二頁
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

        ' The label is appended whatever the answer. Example: C_2 = "Y" gives "■室內裝修", C_2 = "N"
        ' gives "□室內裝修", and any other value gives plain "室內裝修".
        Get_C(CStr(JO("C_1")), mS_1)
        fsetSclData.FCODE_C1 = mS_1 & "拆除執照"

        Get_C(CStr(JO("C_2")), mS_1)
        fsetSclData.FCODE_C2 = mS_1 & "室內裝修"

        Get_C(CStr(JO("C_3")), mS_1)
        fsetSclData.FCODE_C3 = mS_1 & "變更使用者"

        Get_C(CStr(JO("C_4")), mS_1)
        fsetSclData.FCODE_C4 = mS_1 & "變更起造人"

        Get_C(CStr(JO("C_5")), mS_1)
        fsetSclData.FCODE_C5 = mS_1 & "山坡地雜項執照"

        ' Check_YN gets the mark alone, with no label, to fit the one-character CHECK_YN column.
        Get_C(CStr(JO("Check_YN")), mS_1)
        fsetSclData.FCODE_Check_YN = mS_1

        fsetSclData.FCODE39 = CStr(JO("CODE39"))
        fsetSclData.FP02_NAME = CStr(JO("P02_NAME"))
        fsetSclData.FP02_TEL = CStr(JO("P02_TEL"))

        fsetSclData.FCONT_NAME = CStr(JO("CONT_NAME"))
        fsetSclData.FBMSBASE_LICLINK_1 = CStr(JO("BMSBASE_LICLINK_1"))

        fsetSclData.FCODE39_1 = code1128


        'sampleSelfTest
        'CLSWork_T
        MyRow = MyTable.NewRow
        ' Indices 0 to 75 follow the column order of SetDataGridPrivate_CLSWork_T. Inserting a
        ' column there means shifting every later index here.
        MyRow(0) = fsetSclData.FSCD_NO
        MyRow(1) = fsetSclData.FSCD_SEQ
        MyRow(2) = fsetSclData.FREG_KIND
        MyRow(3) = fsetSclData.FP01_NAME
        MyRow(4) = fsetSclData.FCTC_NUM

        MyRow(5) = fsetSclData.FADDR_DES
        MyRow(6) = fsetSclData.FLAND_DES

        MyRow(7) = fsetSclData.FCODE_L1_Y
        MyRow(8) = fsetSclData.FCODE_L1_N
        MyRow(9) = fsetSclData.FCODE_L1_NN

        MyRow(10) = fsetSclData.FCODE_L2_Y
        MyRow(11) = fsetSclData.FCODE_L2_N
        MyRow(12) = fsetSclData.FCODE_L2_NN

        MyRow(13) = fsetSclData.FCODE_L3_Y
        MyRow(14) = fsetSclData.FCODE_L3_N
        MyRow(15) = fsetSclData.FCODE_L3_NN

        MyRow(16) = fsetSclData.FCODE_L4_Y
        MyRow(17) = fsetSclData.FCODE_L4_N
        MyRow(18) = fsetSclData.FCODE_L4_NN

        MyRow(19) = fsetSclData.FCODE_L5_Y
        MyRow(20) = fsetSclData.FCODE_L5_N
        MyRow(21) = fsetSclData.FCODE_L5_NN

        MyRow(22) = fsetSclData.FCODE_L6_Y
        MyRow(23) = fsetSclData.FCODE_L6_N
        MyRow(24) = fsetSclData.FCODE_L6_NN

        MyRow(25) = fsetSclData.FCODE_L7_Y
        MyRow(26) = fsetSclData.FCODE_L7_N
        MyRow(27) = fsetSclData.FCODE_L7_NN

        MyRow(28) = fsetSclData.FCODE_L8_Y
        MyRow(29) = fsetSclData.FCODE_L8_N
        MyRow(30) = fsetSclData.FCODE_L8_NN

        MyRow(31) = fsetSclData.FCODE_L9_Y
        MyRow(32) = fsetSclData.FCODE_L9_N
        MyRow(33) = fsetSclData.FCODE_L9_NN

        MyRow(34) = fsetSclData.FCODE_L10_Y
        MyRow(35) = fsetSclData.FCODE_L10_N
        MyRow(36) = fsetSclData.FCODE_L10_NN

        MyRow(37) = fsetSclData.FCODE_R1_Y
        MyRow(38) = fsetSclData.FCODE_R1_N
        MyRow(39) = fsetSclData.FCODE_R1_NN

        MyRow(40) = fsetSclData.FCODE_R2_Y
        MyRow(41) = fsetSclData.FCODE_R2_N
        MyRow(42) = fsetSclData.FCODE_R2_NN

        MyRow(43) = fsetSclData.FCODE_R3_Y
        MyRow(44) = fsetSclData.FCODE_R3_N
        MyRow(45) = fsetSclData.FCODE_R3_NN

        MyRow(46) = fsetSclData.FCODE_R4_Y
        MyRow(47) = fsetSclData.FCODE_R4_N
        MyRow(48) = fsetSclData.FCODE_R4_NN

        MyRow(49) = fsetSclData.FCODE_R5_Y
        MyRow(50) = fsetSclData.FCODE_R5_N
        MyRow(51) = fsetSclData.FCODE_R5_NN

        MyRow(52) = fsetSclData.FCODE_R6_Y
        MyRow(53) = fsetSclData.FCODE_R6_N
        MyRow(54) = fsetSclData.FCODE_R6_NN

        MyRow(55) = fsetSclData.FCODE_R7_Y
        MyRow(56) = fsetSclData.FCODE_R7_N
        MyRow(57) = fsetSclData.FCODE_R7_NN

        MyRow(58) = fsetSclData.FCODE_R8_Y
        MyRow(59) = fsetSclData.FCODE_R8_N
        MyRow(60) = fsetSclData.FCODE_R8_NN

        MyRow(61) = fsetSclData.FCODE_R9_Y
        MyRow(62) = fsetSclData.FCODE_R9_N
        MyRow(63) = fsetSclData.FCODE_R9_NN

        MyRow(64) = fsetSclData.FCODE_C1
        MyRow(65) = fsetSclData.FCODE_C2
        MyRow(66) = fsetSclData.FCODE_C3

        MyRow(67) = fsetSclData.FCODE_C4
        MyRow(68) = fsetSclData.FCODE_C5

        MyRow(69) = fsetSclData.FCODE39

        MyRow(70) = fsetSclData.FCODE39_1

        MyRow(71) = fsetSclData.FP02_NAME
        MyRow(72) = fsetSclData.FP02_TEL

        MyRow(73) = fsetSclData.FCONT_NAME
        MyRow(74) = fsetSclData.FBMSBASE_LICLINK_1

        MyRow(75) = fsetSclData.FCODE_Check_YN
        ' The table always ends up with exactly one row, which every report band reads.
        MyTable.Rows.Add(MyRow)

    End Sub
    ''' <summary>
    ''' Sends the raw data file, together with s_3 and s_4, to the building-application web service.
    ''' It returns the response body as text, which Form1_Load stores as the barcode.
    ''' </summary>
    Private Function GetCODE128() As String
        Try
            Dim Files As String = ""
            ' This reads the same data file as SetJOSNDataGrid_CLSWork_T but sends it still
            ' Base64-encoded, without decoding it.
            Dim sr As New StreamReader(SystemPath & "\sampleSelfTest_i30_D.txt", System.Text.Encoding.Default)

            While Not sr.EndOfStream
                Files &= sr.ReadLine
            End While
            sr.Close()

            Dim wc As System.Net.WebClient = New System.Net.WebClient
            ' UrlEncode is needed because Base64 text can contain "+", "/" and "=". Left raw in a
            ' query string, a "+" would be read back as a space.
            Dim sUri As String = "http://building-apply.publicwork.ntpc.gov.tw/docupload/docimp?index_key=" & s_3 & "&datatext=" & HttpUtility.UrlEncode(Files) & "&arccheck=" & s_4
            ' DownloadData issues a blocking GET and returns the whole response body as bytes.
            Dim bytes() As Byte = wc.DownloadData(sUri)
            wc.Dispose()
            ' The response bytes are decoded as UTF-8.
            Dim s As String = System.Text.Encoding.GetEncoding("UTF-8").GetString(bytes, 0, bytes.Length)
            Return s
        Catch ex As Exception
            ' After the message, the Function ends without a Return, so the caller receives
            ' Nothing.
            MessageBox.Show(ex.ToString)
        End Try
    End Function
End Class
