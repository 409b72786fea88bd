Imports FastReport
Imports System.Data
Imports System.Data.OleDb
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports System.IO
Imports System.Drawing.Printing
Imports System.Security.Principal

''' <summary>
''' Form that does one job per run. Load reads the command-line arguments, calls one of the button
''' handlers to build the report data, writes the image or Excel file, and closes.
''' </summary>
Public Class frmPccI80
    Dim strPath As String = "", strPassword As String = ""
    ''' <summary>
    ''' Rebuilt on each SetDBconnection call. All twelve connection fields below are created from
    ''' this one string, so every query in the form reads the same Build.mdb with the same provider
    ''' and password settings.
    ''' </summary>
    Dim connetionString As String = ""
    ''' <summary>
    ''' SetDBconnection replaces each connection field with a new, closed OleDbConnection. A builder
    ''' method opens one, fills a DataSet, and closes it again. Open throws on a connection that is
    ''' already open, so two methods that share a field can only run one after the other, never
    ''' nested.
    ''' </summary>
    Dim connectionA0 As OleDbConnection
    Dim connectionA1 As OleDbConnection
    Dim connectionA2 As OleDbConnection
    Dim connectionA3 As OleDbConnection
    Dim connectionA4 As OleDbConnection
    Dim connectionB0 As OleDbConnection
    ''' <summary>
    ''' Code lookups run on connection0 one at a time. GetBLDCODE_DESC opens it, reads all matching
    ''' rows into a DataSet and closes it before returning, so nothing stays open on it from one
    ''' lookup to the next.
    ''' </summary>
    Dim connection0 As OleDbConnection
    Dim connection1 As OleDbConnection
    Dim connection2 As OleDbConnection
    Dim connection3 As OleDbConnection
    Dim connection4 As OleDbConnection
    Dim connection5 As OleDbConnection
    ''' <summary>
    ''' Set only from the command line in Form1_Load. The queries use strIndex_key.Trim; the Excel
    ''' path uses it untrimmed.
    ''' </summary>
    Dim strIndex_key As String = "", strType As String = ""
    ''' <summary>
    ''' sYYYMMDD, sNO1 and sNO2 come from the YYYMMDD, NO1 and NO2 arguments and feed only the
    ''' YYYMMDD_NO1_NO2 column of the BMSBLD table. When sYYYMMDD is empty, that column keeps
    ''' whatever fsetSclData already held.
    ''' </summary>
    Dim sYYYMMDD As String = "", sNO1 As String = "", sNO2 As String = ""
    ''' <summary>
    ''' Every file the program reads or writes is under this folder: Build.mdb, fsrp\*.frx, i80print
    ''' and i80pdf.
    ''' </summary>
    Dim SystemPath As String = Application.StartupPath
    ''' <summary>
    ''' In Button1_Click this holds the BMSBLD table. Button4_Click reassigns the same field to the
    ''' one-row CLSWORK_T table from PrintWork(1). A run dispatches to only one handler, so the two
    ''' uses never meet.
    ''' </summary>
    Dim PrintTableWork As DataTable
    ''' <summary>
    ''' These two tables come from PrintWork_BMSBLDD and PrintWork_BMSBLD_BLK and carry one row per
    ''' matching database row, so either may be empty. Unlike the BMSBLD table, no row is forced in
    ''' when nothing matches.
    ''' </summary>
    Dim PrintTableWork_BMSBLDD As DataTable, PrintTableWork_BMSBLD_BLK As DataTable
    Dim FData As List(Of setSclData) = New List(Of setSclData)
    ''' <summary>
    ''' A single shared instance reused for every row and call, so values from an earlier row stay
    ''' unless overwritten.
    ''' </summary>
    Dim fsetSclData As setSclData = New setSclData
    Dim FBMSData As List(Of setBMSP0102Data) = New List(Of setBMSP0102Data)
    ''' <summary>
    ''' SetJOSNDataGrid_BMSP01 fills this holder in four steps: its own BMSP01 loop, then GetBMSP02,
    ''' GetBMSLAN and GetBMSBASE. Only after all four does one table row get built from it. Any step
    ''' that finds no row leaves its fields as they were.
    ''' </summary>
    Dim fsetBMSP0102Data As setBMSP0102Data = New setBMSP0102Data
    Dim PrintTableWork_C21_1_E1 As DataTable
    ''' <summary>
    ''' Reused for every BMSSTAIR row of the C21_1_E1 floor table. Each of its fields is assigned
    ''' before the row is added, so no value carries over from one floor to the next.
    ''' </summary>
    Dim fsetBMSSTAIRData As setBMSSTAIRData = New setBMSSTAIRData
    Dim PrintTableWork_BMSSTAIR_C21_1_E1 As DataTable
    ''' <summary>
    ''' Holds one memo text at a time. SetJOSNDataGrid_BMSMEMO sets it before every Rows.Add,
    ''' including the blank row it adds when the case has no memo.
    ''' </summary>
    Dim fsetBMSMEMOData As setBMSMEMOData = New setBMSMEMOData
    Dim PrintTableWork_BMSMEMO_C21_1_E1 As DataTable
    ''' <summary>
    ''' Button3_Click fills the I40 table fields below on every run, whichever of the two I40 forms
    ''' it prints. A builder that fails returns Nothing, its Tables.Add then throws, and neither
    ''' form comes out.
    ''' </summary>
    Dim PrintTableWork_I40_17 As DataTable
    Dim PrintTableWork_BMSSTAIR_I40_17 As DataTable
    Dim PrintTableWork_BMSMEMO_I40_17 As DataTable
    Dim PrintTableWork_BMSBASE_I40_17 As DataTable
    Dim PrintTableWork_BMSSSTAIR_I40_17 As DataTable
    Dim PrintTableWork_BMSP03_I40_18 As DataTable
    Dim PrintTableWork_BMSP04_I40_18 As DataTable
    ''' <summary>
    ''' Reused for every floor of the I40 stair table, and all of its fields are reassigned per row.
    ''' After the loop its INDEX_KEY still holds the last floor's key, and the total row reuses that
    ''' key.
    ''' </summary>
    Dim fsetBMSSTAIR_I40_Data As setBMSSTAIR_I40_Data = New setBMSSTAIR_I40_Data
    ''' <summary>
    ''' Reused per BMSBASE row in the I40 base builder. Each field is set before Rows.Add, so
    ''' several BMSBASE rows for one key give independent table rows rather than one merged row.
    ''' </summary>
    Dim fsetBMSBASE_I40_17_Data As setBMSBASE_I40_17_Data = New setBMSBASE_I40_17_Data
    ''' <summary>
    ''' The BMSP03 and BMSP04 holders are overwritten field by field for each database row and
    ''' copied into a new table row straight away, so only the last row's values remain in them
    ''' afterwards.
    ''' </summary>
    Dim fsetBMSP03_I40_18_Data As setBMSP03_I40_18_Data = New setBMSP03_I40_18_Data
    Dim fsetBMSP04_I40_18_Data As setBMSP04_I40_18_Data = New setBMSP04_I40_18_Data

    ''' <summary>
    ''' Creates fresh, unopened connections to Build.mdb in the startup folder. Every handler calls
    ''' this first. Separate connections let one query's connection stay open while code lookups run
    ''' on connection0.
    ''' </summary>
    Private Sub SetDBconnection()

        Dim strMoveToPath As String = ""

        ' The database is always Build.mdb beside the executable. No command-line argument can
        ' point the form at another file, and the same path goes into every connection built
        ' below.
        strMoveToPath = SystemPath & "\Build.mdb"


        strPassword = "<DB_PASSWORD>"
        ' The Jet 4.0 OLE DB provider is available only to 32-bit processes, so the program must
        ' run as x86.
        connetionString = "Provider = Microsoft.Jet.OLEDB.4.0;Data Source=" & strMoveToPath & ";Jet OLEDB:Database Password=" & strPassword & ";"

        ' New objects replace whatever these fields held, so each handler starts with every
        ' connection closed. Nothing is opened until a builder calls Open or a DataAdapter's Fill
        ' opens a connection for itself.
        connectionA0 = New OleDbConnection(connetionString)
        connectionA1 = New OleDbConnection(connetionString)
        connectionA2 = New OleDbConnection(connetionString)
        connectionA3 = New OleDbConnection(connetionString)
        connectionA4 = New OleDbConnection(connetionString)
        connectionB0 = New OleDbConnection(connetionString)
        connection0 = New OleDbConnection(connetionString)
        connection1 = New OleDbConnection(connetionString)
        connection2 = New OleDbConnection(connetionString)
        connection3 = New OleDbConnection(connetionString)
        connection4 = New OleDbConnection(connetionString)
        connection5 = New OleDbConnection(connetionString)


    End Sub

    ''' <summary>
    ''' A handler that fails shows its message, and Button4_Click may find no template. In either
    ''' case Me.Close is never reached, and the form stays open until the user closes it. A
    ''' successful handler closes the form itself.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' CommandLineArgs holds only the arguments, not the program name. Each argument has the
        ' form KEY=VALUE, and an argument without "=" is ignored.
        For Each arg As String In My.Application.CommandLineArgs
            ' Only the text between the first and second "=" is kept, so "INDEX_KEY=A=B" yields
            ' "A". When a key appears twice, the later value wins.
            Dim parts() As String = arg.Split("="c)

            If parts.Length > 1 Then
                ' Keys are matched case-insensitively, but the values are stored exactly as given.
                If parts(0).ToUpper.Equals("INDEX_KEY") Then
                    strIndex_key = parts(1)
                ElseIf parts(0).ToUpper.Equals("TYPE") Then
                    strType = parts(1)
                ElseIf parts(0).ToUpper.Equals("YYYMMDD") Then
                    sYYYMMDD = parts(1)
                ElseIf parts(0).ToUpper.Equals("NO1") Then
                    sNO1 = parts(1)
                ElseIf parts(0).ToUpper.Equals("NO2") Then
                    sNO2 = parts(1)
                End If
            End If
        Next

        ' TYPE is compared case-sensitively, so "i40_17" does not match here and falls through to
        ' Button1_Click.
        If strType.Equals("I40_17") Then 'I40附表17
            ' Both I40 types go to the same handler. It tests strType again to choose between the
            ' 附表17 and 附表18 templates and their output image names.
            Button3_Click(Nothing, Nothing)
        ElseIf strType.Equals("I40_18") Then  'I40附表18
            Button3_Click(Nothing, Nothing)
        ElseIf strType.Equals("20181228A4") Then  'I80 A3
            ' This type writes an Excel copy under i80pdf instead of rendering a FastReport image,
            ' and it reads no database table at all.
            Button4_Click(Nothing, Nothing)
        ElseIf strType.Equals("20181228A3") Then  ' A3 自主檢查
            ' This type renders a fixed template with no data registered, so the case key and the
            ' other arguments have no effect on its output.
            Button5_Click(Nothing, Nothing)
        Else
            If strType.Equals("E1") Then
                ' E1 builds the C21_1_E1 form. Its template and output names are fixed and do not
                ' depend on the TYPE text.
                Button2_Click(Nothing, Nothing)
            Else
                ' Any other TYPE, including none, goes to Button1_Click. It builds file names from
                ' TYPE, so an empty TYPE loads fsrp\renovation_i80_.frx.
                Button1_Click(Nothing, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the report selected by TYPE from four tables. One is the first BMSBLDD person, read
    ''' straight into dataBuildBLD. The other three are the BMSBLD, BMSBLDD and BMSBLD_BLK tables
    ''' built by the PrintWork functions. Each is registered under a fixed name that the template
    ''' must define. The report is then prepared, exported to one PNG and renamed to its .0.png
    ''' form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim dataBuildBLD As DataSet = New DataSet
        ' SetDBconnection must come first, because every query below uses the connection fields it
        ' creates. Without it the fields would be Nothing and the first Fill would throw.
        SetDBconnection()

        ' Only the first person (PERSON_SEQ = 1) is loaded here; SetJOSNDataGrid_BMSBLDD loads all
        ' of them.
        Dim strBMSBLDD_sql As String = "SELECT * from BMSBLDD WHERE INDEX_KEY=? AND PERSON_SEQ = 1 "

        Try

            ' The output folders are created on demand before anything is written. CreateDirectory
            ' would also create any missing parent folders along the path.
            Dim SaveFilePath As String = SystemPath & "\i80print"
            If Not System.IO.Directory.Exists(SaveFilePath) Then
                My.Computer.FileSystem.CreateDirectory(SaveFilePath)
            End If

            Dim SaveFilePathPDF As String = SystemPath & "\i80pdf"
            If Not System.IO.Directory.Exists(SaveFilePathPDF) Then
                My.Computer.FileSystem.CreateDirectory(SaveFilePathPDF)
            End If

            ' connectionA0 is never opened here. Fill opens a closed connection for the length of
            ' the query and closes it again, so the Close after Dispose finds it already closed.
            Dim sqlDA0_1 As New OleDbDataAdapter(strBMSBLDD_sql, connectionA0)
            sqlDA0_1.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)
            ' Fill puts the rows in a new table named "Table". With no matching person the table
            ' still exists but is empty, so Tables(0) below is always there to rename.
            sqlDA0_1.Fill(dataBuildBLD)

            ' RegisterData registers tables by name, so this name must match the data source name
            ' in the .frx.
            dataBuildBLD.Tables(0).TableName = "BMSBLDD_first_i80_A0"

            sqlDA0_1.Dispose()
            connectionA0.Close()

            ' The three builders run in this order, and each opens and closes its own connection
            ' field: connectionA1, connection4 and connection5. Code lookups run on connection0 in
            ' between. A builder that fails returns Nothing, and the matching Tables.Add below
            ' then throws.
            PrintTableWork = PrintWork()
            PrintTableWork_BMSBLDD = PrintWork_BMSBLDD()
            PrintTableWork_BMSBLD_BLK = PrintWork_BMSBLD_BLK()

            ' A new report object is created for each run. Load fills it with the template read
            ' from the fsrp folder for the current TYPE.
            Dim report1 = New FastReport.Report
            ' TYPE "A1" loads fsrp\renovation_i80_A1.frx and produces
            ' i80print\renovation_i80_A1.0.png.
            report1.Load(SystemPath & "\fsrp\renovation_i80_" & strType & ".frx")

            ' Each generated table goes into a new DataSet of its own. RegisterData then exposes
            ' it under its TableName, so every builder names its table before returning it.
            Dim ds1 As New DataSet()
            ds1.Tables.Add(PrintTableWork)
            report1.RegisterData(ds1)
            ' Registered sources are turned on by name. A name not found in the report makes
            ' GetDataSource return Nothing, and the outer handler reports the error.
            report1.GetDataSource("BMSBLD_i80_A0").Enabled = True

            Dim ds2 As New DataSet()
            ds2.Tables.Add(PrintTableWork_BMSBLDD)
            report1.RegisterData(ds2)
            report1.GetDataSource("BMSBLDD_i80_A0").Enabled = True

            Dim ds3 As New DataSet()
            ds3.Tables.Add(PrintTableWork_BMSBLD_BLK)
            report1.RegisterData(ds3)
            report1.GetDataSource("BMSBLD_BLK_i80_A0").Enabled = True

            ' dataBuildBLD is registered as it is. Its table already belongs to that DataSet, and
            ' Tables.Add would refuse to put it into a second one.
            report1.RegisterData(dataBuildBLD)
            report1.GetDataSource("BMSBLDD_first_i80_A0").Enabled = True

            ' Prepare lays out the pages from the enabled sources. It has to follow every
            ' RegisterData and Enabled call and come before Export, or the image would not reflect
            ' the data.
            report1.Prepare()
            Dim converter As FastReport.Export.Image.ImageExport = New FastReport.Export.Image.ImageExport
            ' The image is rendered at 250 dpi, so a page 8.27 inches wide comes out about 2067
            ' pixels wide.
            converter.Resolution = 250
            ' The export writes renovation_i80_<TYPE>.png under i80print. The block below moves it
            ' to the .0.png name, and that file is what a finished run leaves behind.
            report1.Export(converter, SystemPath & "\i80print\renovation_i80_" & strType & ".png")

            Try
                ' The .0.png of an earlier run is deleted first because Rename fails when the target
                ' exists. Any other failure is caught here so the report is still disposed and the
                ' form closes.
                IO.File.Delete(SystemPath & "\i80print\renovation_i80_" & strType & ".0.png")
                Rename(SystemPath & "\i80print\renovation_i80_" & strType & ".png", SystemPath & "\i80print\renovation_i80_" & strType & ".0.png")

            Catch ex As Exception
                MessageBox.Show(" 名稱變更失敗原因 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            report1.Dispose()

            ' Reached only when everything above succeeded. An exception skips it and goes to the
            ' Catch below, which shows the message and leaves the form open.
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#Region " 處理產生資料 "
    ''' <summary>
    ''' On failure this shows the message and returns Nothing. The caller's Tables.Add then throws
    ''' and its own handler reports it. The overload PrintWork(Integer) builds a different table for
    ''' the Excel path.
    ''' </summary>
    Public Function PrintWork() As DataTable
        ' The columns must exist before SetJOSNDataGrid_BMSBLD adds its positional row, so these
        ' two calls cannot swap places.
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSBLD(MyTable)
            SetJOSNDataGrid_BMSBLD(MyTable)

            ' Button1_Click enables this source under the name BMSBLD_i80_A0. Renaming the table
            ' here means changing that call and the template's data source as well.
            MyTable.TableName = "BMSBLD_i80_A0"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSBLD 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Function
    ''' <summary>
    ''' Defines the columns of the BMSBLD_i80_A0 table in the order SetJOSNDataGrid_BMSBLD supplies
    ''' values. Adding, removing or reordering a column here needs the same change in the Rows.Add
    ''' array, and the .frx expects these names.
    ''' </summary>
    Public Sub SetDataGridPrivate_BMSBLD(ByRef MyTable As DataTable)
        ' Every column follows one pattern: String type with a MaxLength. MaxLength is checked
        ' when a row is added, so each limit below is the longest text that field may carry in the
        ' report.
        Dim MyDataColumn As DataColumn

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "INDEX_KEY"
        ' INDEX_KEY takes up to 20 characters. It holds the key as read back from the BMSBLD row,
        ' not the command-line text.
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "LICENSE_DESC"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_NAME"
        MyDataColumn.MaxLength = 70
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_BOSS"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_BIRTH"
        MyDataColumn.MaxLength = 14
        ' APPL_BIRTH receives the database value as produced by ToString, up to 14 characters.
        ' Nothing in the row builder reformats it as a date.
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_IDNO"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_ZIP"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_ADDR"
        MyDataColumn.MaxLength = 120
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_TEL"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_NAME"
        MyDataColumn.MaxLength = 60
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_ZIP"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_ADDR"
        MyDataColumn.MaxLength = 60
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_ID_WORD"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_ID_AREA"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_ID_NO"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_ID_NO1"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_BLD_NO"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_TEL"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_NO"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_BOSS_NAME"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_BOSS_IDNO"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_BOSS_TEL"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_TEC_NAME"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_TEC_NO"
        ' With no COM_TEC_NO, this column receives the whole COM_ID. A company ID longer than 50
        ' characters then makes Rows.Add throw, even though the COM_ID column itself allows 100.
        MyDataColumn.MaxLength = 50
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_TEC_TEL"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_NAME"
        MyDataColumn.MaxLength = 60
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_ZIP"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_ADDR"
        MyDataColumn.MaxLength = 60
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_REG_WORD"
        ' The one-character limits on BUILD_REG_WORD and BUILD_REG_CLAS let only single-character
        ' values through. The class codes "1" to "4" that choose a BUILD_ID prefix all fit.
        MyDataColumn.MaxLength = 1
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_REG_CLAS"
        MyDataColumn.MaxLength = 1
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_REG_NO"
        ' BUILD_REG_NO and BUILD_REG_PRI are stored raw, with limits of 6 and 3 characters. The
        ' composed BUILD_ID goes into its own, longer column near the end.
        MyDataColumn.MaxLength = 6
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_REG_PRI"
        MyDataColumn.MaxLength = 3
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_BLD_NO"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_TEL"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_NO"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_BOSS_NAME"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_BOSS_IDNO"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_BOSS_TEL"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_TEC_NAME"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_TEC_NO"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)


        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_TEC_TEL"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "ARC_ZIP"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "ARC_ADDR"
        MyDataColumn.MaxLength = 60
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "SECTION"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "ROAD_NO1"
        ' The two road numbers allow four characters each, while the BMSP01 layout gives its own
        ' road numbers ten.
        MyDataColumn.MaxLength = 4
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "ROAD_NO2"
        MyDataColumn.MaxLength = 4
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILDING_CATEGORY"
        ' BUILDING_CATEGORY and CHECK_FLAG are copied raw, with limits of 2 and 1 characters. The
        ' row builder does not decode either of them.
        MyDataColumn.MaxLength = 2
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "CHECK_FLAG"
        MyDataColumn.MaxLength = 1
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "REMARK"
        ' REMARK and CLSRAN allow 254 characters each. CLSRAN also picks the 綜, 專 or 士 prefix of
        ' BUILD_ID, but this column holds the raw value.
        MyDataColumn.MaxLength = 254
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "CLSRAN"
        MyDataColumn.MaxLength = 254
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "TECEDT"
        ' TECEDT and CLSEDT hold at most seven characters each and are copied raw from BMSBLD.
        MyDataColumn.MaxLength = 7
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "CLSEDT"
        MyDataColumn.MaxLength = 7
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "TECEDTW"
        MyDataColumn.MaxLength = 14
        MyTable.Columns.Add(MyDataColumn)


        ' The second-applicant columns have their own limits, several tighter than the first
        ' applicant's. APPL_BOSS_2 allows 10 where APPL_BOSS allows 20, and APPL_ADDR_2 allows 60
        ' where APPL_ADDR allows 120.
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_NAME_2"
        MyDataColumn.MaxLength = 70
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_BOSS_2"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_BIRTH_2"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_IDNO_2"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_ZIP_2"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_ADDR_2"
        MyDataColumn.MaxLength = 60
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_TEL_2"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        ' From here on the _DESC columns hold BLDCODE descriptions rather than codes. Each allows
        ' 100 characters, and a code with no BLDCODE entry leaves its description empty.
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_ZIP_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_ZIP_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_ZIP_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "ARC_ZIP_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "APPL_ZIP_2_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)


        ' COM_ID_WORD_DESC and BUILD_REG_WORD_DESC hold WORD-type descriptions. COM_ID_WORD_DESC
        ' also forms the opening part of COM_ID when no COM_BLD_NO is set.
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_ID_WORD_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_REG_WORD_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        ' COM_ID and BUILD_ID hold the composed identification texts, and YYYMMDD_NO1_NO2 holds
        ' the composed date line. These three are the last values in the Rows.Add array, in this
        ' order.
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COM_ID"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILD_ID"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "YYYMMDD_NO1_NO2"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

    End Sub
    ''' <summary>
    ''' Reads the BMSBLD rows for the trimmed key and copies every column into fsetSclData as text.
    ''' It resolves zone and word codes through GetBLDCODE_DESC, composes COM_ID, BUILD_ID, both
    ''' technician numbers and the date line, and finally adds one row. connectionA1 stays open from
    ''' before the query until after that row is added.
    ''' </summary>
    Public Sub SetJOSNDataGrid_BMSBLD(ByRef MyTable As DataTable)

        Dim dataBuildBLD As DataSet = New DataSet
        Dim sBMSBLD_sql As String = "SELECT A.*  from BMSBLD A  WHERE A.INDEX_KEY=? "

        ' connectionA1 stays open through the loop because the code lookups inside it go through
        ' connection0. SetJOSNDataGrid_BMSP01 and SetJOSNDataGrid_BMSSSTAIR open the same
        ' connection, so this method has to reach its Close before either of them runs.
        connectionA1.Open()

        Dim sqlDA0_1_1 As New OleDbDataAdapter(sBMSBLD_sql, connectionA1)
        sqlDA0_1_1.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)

        ' connectionA1 was already open before Fill, so Fill leaves it open. The loop below works
        ' on the filled DataSet, not on a live reader, so the lookups inside it never compete with
        ' this query.
        sqlDA0_1_1.Fill(dataBuildBLD)
        sqlDA0_1_1.Dispose()

        ' Every BMSBLD row writes into the same fsetSclData instance, and only one table row is
        ' added after the loop. With several matching rows, the last one wins. With none, the row
        ' is built from whatever fsetSclData already holds.
        For Each row As System.Data.DataRow In dataBuildBLD.Tables(0).Rows

            ' ToString turns a null column into an empty string. Every field is therefore text,
            ' and the empty checks below treat null and "" the same way.
            fsetSclData.FINDEX_KEY = row.Item("INDEX_KEY").ToString()
            fsetSclData.FLICENSE_DESC = row.Item("LICENSE_DESC").ToString()
            fsetSclData.FAPPL_NAME = row.Item("APPL_NAME").ToString()
            fsetSclData.FAPPL_BOSS = row.Item("APPL_BOSS").ToString()
            fsetSclData.FAPPL_BIRTH = row.Item("APPL_BIRTH").ToString()
            fsetSclData.FAPPL_IDNO = row.Item("APPL_IDNO").ToString()
            ' Only the displayed APPL_ZIP is trimmed; the ZON lookup below uses the untrimmed
            ' value.
            fsetSclData.FAPPL_ZIP = row.Item("APPL_ZIP").ToString().Trim()
            fsetSclData.FAPPL_ADDR = row.Item("APPL_ADDR").ToString()
            fsetSclData.FAPPL_TEL = row.Item("APPL_TEL").ToString()
            fsetSclData.FCOM_NAME = row.Item("COM_NAME").ToString()
            fsetSclData.FCOM_ZIP = row.Item("COM_ZIP").ToString()
            fsetSclData.FCOM_ADDR = row.Item("COM_ADDR").ToString()
            fsetSclData.FCOM_ID_WORD = row.Item("COM_ID_WORD").ToString()
            fsetSclData.FCOM_ID_AREA = row.Item("COM_ID_AREA").ToString()
            fsetSclData.FCOM_ID_NO = row.Item("COM_ID_NO").ToString()
            fsetSclData.FCOM_ID_NO1 = row.Item("COM_ID_NO1").ToString()
            fsetSclData.FCOM_BLD_NO = row.Item("COM_BLD_NO").ToString()
            fsetSclData.FCOM_TEL = row.Item("COM_TEL").ToString()
            fsetSclData.FCOM_NO = row.Item("COM_NO").ToString()
            fsetSclData.FCOM_BOSS_NAME = row.Item("COM_BOSS_NAME").ToString()
            fsetSclData.FCOM_BOSS_IDNO = row.Item("COM_BOSS_IDNO").ToString()
            fsetSclData.FCOM_BOSS_TEL = row.Item("COM_BOSS_TEL").ToString()
            ' COM_TEC_NO is not copied in this block. FCOM_TEC_NO is composed further down, either
            ' from COM_TEC_NO or from COM_ID.
            fsetSclData.FCOM_TEC_NAME = row.Item("COM_TEC_NAME").ToString()
            fsetSclData.FCOM_TEC_TEL = row.Item("COM_TEC_TEL").ToString()
            fsetSclData.FBUILD_NAME = row.Item("BUILD_NAME").ToString()
            fsetSclData.FBUILD_ZIP = row.Item("BUILD_ZIP").ToString()
            fsetSclData.FBUILD_ADDR = row.Item("BUILD_ADDR").ToString()
            fsetSclData.FBUILD_REG_WORD = row.Item("BUILD_REG_WORD").ToString()
            fsetSclData.FBUILD_REG_CLAS = row.Item("BUILD_REG_CLAS").ToString()
            fsetSclData.FBUILD_REG_NO = row.Item("BUILD_REG_NO").ToString()
            fsetSclData.FBUILD_REG_PRI = row.Item("BUILD_REG_PRI").ToString()
            fsetSclData.FBUILD_BLD_NO = row.Item("BUILD_BLD_NO").ToString()
            fsetSclData.FBUILD_TEL = row.Item("BUILD_TEL").ToString()
            fsetSclData.FBUILD_NO = row.Item("BUILD_NO").ToString()
            fsetSclData.FBUILD_BOSS_NAME = row.Item("BUILD_BOSS_NAME").ToString()
            fsetSclData.FBUILD_BOSS_IDNO = row.Item("BUILD_BOSS_IDNO").ToString()
            fsetSclData.FBUILD_BOSS_TEL = row.Item("BUILD_BOSS_TEL").ToString()
            ' In the same way, BUILD_TEC_NO is set further down after its own empty check, not in
            ' this block.
            fsetSclData.FBUILD_TEC_NAME = row.Item("BUILD_TEC_NAME").ToString()
            fsetSclData.FBUILD_TEC_TEL = row.Item("BUILD_TEC_TEL").ToString()
            fsetSclData.FARC_ZIP = row.Item("ARC_ZIP").ToString()
            fsetSclData.FARC_ADDR = row.Item("ARC_ADDR").ToString()
            fsetSclData.FSECTION = row.Item("SECTION").ToString()
            fsetSclData.FROAD_NO1 = row.Item("ROAD_NO1").ToString()
            fsetSclData.FROAD_NO2 = row.Item("ROAD_NO2").ToString()
            fsetSclData.FBUILDING_CATEGORY = row.Item("BUILDING_CATEGORY").ToString()
            fsetSclData.FCHECK_FLAG = row.Item("CHECK_FLAG").ToString()
            fsetSclData.FREMARK = row.Item("REMARK").ToString()
            fsetSclData.FCLSRAN = row.Item("CLSRAN").ToString()
            fsetSclData.FTECEDT = row.Item("TECEDT").ToString()
            fsetSclData.FCLSEDT = row.Item("CLSEDT").ToString()
            fsetSclData.FTECEDTW = row.Item("TECEDTW").ToString()

            fsetSclData.FAPPL_NAME_2 = row.Item("APPL_NAME_2").ToString()
            fsetSclData.FAPPL_BOSS_2 = row.Item("APPL_BOSS_2").ToString()
            fsetSclData.FAPPL_BIRTH_2 = row.Item("APPL_BIRTH_2").ToString()
            fsetSclData.FAPPL_IDNO_2 = row.Item("APPL_IDNO_2").ToString()
            fsetSclData.FAPPL_ZIP_2 = row.Item("APPL_ZIP_2").ToString()
            fsetSclData.FAPPL_ADDR_2 = row.Item("APPL_ADDR_2").ToString()
            fsetSclData.FAPPL_TEL_2 = row.Item("APPL_TEL_2").ToString()

            ' Each description is a separate query through GetBLDCODE_DESC, so one BMSBLD row
            ' costs seven BLDCODE queries across these two groups. A code with no entry gives an
            ' empty description and no error.
            fsetSclData.FAPPL_ZIP_DESC = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("APPL_ZIP").ToString() & "'")
            fsetSclData.FCOM_ZIP_DESC = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("COM_ZIP").ToString() & "'")
            fsetSclData.FBUILD_ZIP_DESC = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("BUILD_ZIP").ToString() & "'")
            fsetSclData.FARC_ZIP_DESC = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("ARC_ZIP").ToString() & "'")
            fsetSclData.FAPPL_ZIP_2_DESC = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("APPL_ZIP_2").ToString() & "'")

            ' COM_ID_WORD_DESC is read again just below to build COM_ID, so this lookup has to
            ' stay ahead of that step.
            fsetSclData.FCOM_ID_WORD_DESC = GetBLDCODE_DESC("code_type='WORD' AND CODE_SEQ='" & row.Item("COM_ID_WORD").ToString() & "'")
            fsetSclData.FBUILD_REG_WORD_DESC = GetBLDCODE_DESC("code_type='WORD' AND CODE_SEQ='" & row.Item("BUILD_REG_WORD").ToString() & "'")

            ' A non-empty COM_BLD_NO takes priority over the word, area and number form.
            If row.Item("COM_BLD_NO").ToString().Equals("") Then
                ' COM_ID_NO1 decides only whether "-" and its value come before 號. The word
                ' description, area and padded number are the same in both forms.
                If row.Item("COM_ID_NO1").ToString().Equals("") Then
                    ' When COM_BLD_NO is empty, the ID is built from the word description, area
                    ' and number padded to six digits. Word description "X", area "A" and number
                    ' "123" give "X字第A000123號", and COM_ID_NO1 "2" gives "X字第A000123-2號". Numbers
                    ' longer than six digits are kept whole.
                    fsetSclData.COM_ID = fsetSclData.FCOM_ID_WORD_DESC & "字第" & row.Item("COM_ID_AREA").ToString() & row.Item("COM_ID_NO").ToString.PadLeft(6, "0") & "號"
                Else
                    fsetSclData.COM_ID = fsetSclData.FCOM_ID_WORD_DESC & "字第" & row.Item("COM_ID_AREA").ToString() & row.Item("COM_ID_NO").ToString.PadLeft(6, "0") & "-" & row.Item("COM_ID_NO1").ToString() & "號"
                End If
            Else
                ' Here the registration number alone forms the ID: COM_BLD_NO "123" gives
                ' "內營室業字號123號". The word, area and number columns play no part in it.
                fsetSclData.COM_ID = "內營室業字號" & row.Item("COM_BLD_NO").ToString() & "號"
            End If
            ' With no COM_TEC_NO, the technician line repeats the company ID built above.
            If row.Item("COM_TEC_NO").ToString().Equals("") Then
                fsetSclData.FCOM_TEC_NO = fsetSclData.COM_ID
            Else
                ' A technician number is wrapped the same way, so COM_TEC_NO "45" gives
                ' "內營室技字號45號".
                fsetSclData.FCOM_TEC_NO = "內營室技字號" & row.Item("COM_TEC_NO").ToString() & "號"

            End If

            ' Without BUILD_BLD_NO, the ID starts with the CLSRAN and BUILD_REG_CLAS prefixes.
            ' Codes outside 1–3 and 1–4 add no prefix. CLSRAN "2", class "1", word "K" and number
            ' "123" give "專甲K字第123", and BUILD_REG_PRI "4" gives "專甲K字第123-4". The raw
            ' BUILD_REG_WORD is used here, not its description.
            If row.Item("BUILD_BLD_NO").ToString().Equals("") Then
                ' Both prefixes start empty, so an unrecognised CLSRAN or BUILD_REG_CLAS adds
                ' nothing, and the ID begins directly with BUILD_REG_WORD.
                Dim S_CLSRAN As String = ""
                If row.Item("CLSRAN").ToString().Equals("1") Then
                    S_CLSRAN = "綜"
                ElseIf row.Item("CLSRAN").ToString().Equals("2") Then
                    S_CLSRAN = "專"
                ElseIf row.Item("CLSRAN").ToString().Equals("3") Then
                    S_CLSRAN = "士"
                End If
                Dim S_BUILD_REG_CLAS As String = ""
                If row.Item("BUILD_REG_CLAS").ToString().Equals("1") Then
                    S_BUILD_REG_CLAS = "甲"
                ElseIf row.Item("BUILD_REG_CLAS").ToString().Equals("2") Then
                    S_BUILD_REG_CLAS = "乙"
                ElseIf row.Item("BUILD_REG_CLAS").ToString().Equals("3") Then
                    S_BUILD_REG_CLAS = "丙"
                ElseIf row.Item("BUILD_REG_CLAS").ToString().Equals("4") Then
                    S_BUILD_REG_CLAS = "直甲"
                End If
                ' BUILD_REG_PRI decides only whether "-" and its value follow the number. Unlike
                ' COM_ID, BUILD_ID gets no zero padding and no closing 號 in this form.
                If row.Item("BUILD_REG_PRI").ToString().Equals("") Then
                    fsetSclData.BUILD_ID = S_CLSRAN & S_BUILD_REG_CLAS & row.Item("BUILD_REG_WORD").ToString() & "字第" & row.Item("BUILD_REG_NO").ToString()

                Else
                    fsetSclData.BUILD_ID = S_CLSRAN & S_BUILD_REG_CLAS & row.Item("BUILD_REG_WORD").ToString() & "字第" & row.Item("BUILD_REG_NO").ToString() & "-" & row.Item("BUILD_REG_PRI").ToString()

                End If

            Else
                ' A non-empty BUILD_BLD_NO replaces the whole composed form, with no CLSRAN or
                ' class prefix: "88" gives "內營室業字號88號".
                fsetSclData.BUILD_ID = "內營室業字號" & row.Item("BUILD_BLD_NO").ToString() & "號"

            End If
            ' An empty BUILD_TEC_NO stays empty. Unlike the company side, there is no fallback to
            ' BUILD_ID, and neither branch adds a 內營室技字號 wrapper.
            If row.Item("BUILD_TEC_NO").ToString().Equals("") Then
                fsetSclData.FBUILD_TEC_NO = ""
            Else
                fsetSclData.FBUILD_TEC_NO = row.Item("BUILD_TEC_NO").ToString()

            End If
            ' sYYYMMDD needs at least seven characters, or Substring throws and PrintWork reports
            ' the error. "1071228" with NO1 "A" and NO2 "9" gives "107 年 12 月 28 日  A字第9號".
            If sYYYMMDD <> "" Then
                ' This sits inside the row loop, so the date line is built only when BMSBLD has at
                ' least one row for the key.
                fsetSclData.YYYMMDD_NO1_NO2 = sYYYMMDD.Substring(0, 3) & " 年 " & sYYYMMDD.Substring(3, 2).PadLeft(2, "0") & " 月 " & sYYYMMDD.Substring(5, 2).PadLeft(2, "0") & " 日  " & sNO1 & "字第" & sNO2 & "號"
            End If
        Next
        ' Rows.Add with an object array fills columns by position. The order here must match the
        ' column order in SetDataGridPrivate_BMSBLD exactly, or values land in the wrong fields. A
        ' string longer than a column's MaxLength makes Rows.Add throw. For example, a
        ' two-character BUILD_REG_WORD against MaxLength 1 fails, and PrintWork catches the error.
        MyTable.Rows.Add(New Object() {fsetSclData.FINDEX_KEY, fsetSclData.FLICENSE_DESC, fsetSclData.FAPPL_NAME, fsetSclData.FAPPL_BOSS, fsetSclData.FAPPL_BIRTH, fsetSclData.FAPPL_IDNO,
                                       fsetSclData.FAPPL_ZIP, fsetSclData.FAPPL_ADDR, fsetSclData.FAPPL_TEL, fsetSclData.FCOM_NAME, fsetSclData.FCOM_ZIP, fsetSclData.FCOM_ADDR,
                                       fsetSclData.FCOM_ID_WORD, fsetSclData.FCOM_ID_AREA, fsetSclData.FCOM_ID_NO, fsetSclData.FCOM_ID_NO1, fsetSclData.FCOM_BLD_NO,
                                       fsetSclData.FCOM_TEL, fsetSclData.FCOM_NO, fsetSclData.FCOM_BOSS_NAME, fsetSclData.FCOM_BOSS_IDNO, fsetSclData.FCOM_BOSS_TEL, fsetSclData.FCOM_TEC_NAME,
                                       fsetSclData.FCOM_TEC_NO, fsetSclData.FCOM_TEC_TEL,
                                       fsetSclData.FBUILD_NAME, fsetSclData.FBUILD_ZIP, fsetSclData.FBUILD_ADDR, fsetSclData.FBUILD_REG_WORD, fsetSclData.FBUILD_REG_CLAS, fsetSclData.FBUILD_REG_NO, fsetSclData.FBUILD_REG_PRI,
                                       fsetSclData.FBUILD_BLD_NO, fsetSclData.FBUILD_TEL, fsetSclData.FBUILD_NO, fsetSclData.FBUILD_BOSS_NAME, fsetSclData.FBUILD_BOSS_IDNO, fsetSclData.FBUILD_BOSS_TEL, fsetSclData.FBUILD_TEC_NAME, fsetSclData.FBUILD_TEC_NO, fsetSclData.FBUILD_TEC_TEL, fsetSclData.FARC_ZIP, fsetSclData.FARC_ADDR,
                                       fsetSclData.FSECTION, fsetSclData.FROAD_NO1, fsetSclData.FROAD_NO2, fsetSclData.FBUILDING_CATEGORY, fsetSclData.FCHECK_FLAG, fsetSclData.FREMARK, fsetSclData.FCLSRAN, fsetSclData.FTECEDT,
                                       fsetSclData.FCLSEDT, fsetSclData.FTECEDTW, fsetSclData.FAPPL_NAME_2, fsetSclData.FAPPL_BOSS_2, fsetSclData.FAPPL_BIRTH_2, fsetSclData.FAPPL_IDNO_2,
                                       fsetSclData.FAPPL_ZIP_2, fsetSclData.FAPPL_ADDR_2, fsetSclData.FAPPL_TEL_2, fsetSclData.FAPPL_ZIP_DESC, fsetSclData.FCOM_ZIP_DESC, fsetSclData.FBUILD_ZIP_DESC, fsetSclData.FARC_ZIP_DESC, fsetSclData.FAPPL_ZIP_2_DESC,
                                       fsetSclData.FCOM_ID_WORD_DESC, fsetSclData.FBUILD_REG_WORD_DESC, fsetSclData.COM_ID, fsetSclData.BUILD_ID, fsetSclData.YYYMMDD_NO1_NO2})
        connectionA1.Close()
    End Sub

    ''' <summary>
    ''' Six String columns in the order SetJOSNDataGrid_BMSBLDD supplies them. Button1_Click's
    ''' template reads them as the BMSBLDD_i80_A0 source.
    ''' </summary>
    Public Sub SetDataGridPrivate_BMSBLDD(ByRef MyTable As DataTable)
        Dim MyDataColumn As DataColumn


        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "INDEX_KEY"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' STORY_CODE receives the STC description, not the raw code, so its 40-character limit
        ' applies to the looked-up text.
        MyDataColumn.ColumnName = "STORY_CODE"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "STORY_AREA_OLD"
        MyDataColumn.MaxLength = 30
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "STORY_AREA_NEW"
        MyDataColumn.MaxLength = 30
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "STORY_LOCATE"
        MyDataColumn.MaxLength = 60
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "STORY_USAGE_NEW_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

    End Sub
    ''' <summary>
    ''' Works like PrintWork: define the columns, fill them, name the table. Any failure shows its
    ''' message, and the function then ends without a value and returns Nothing.
    ''' </summary>
    Public Function PrintWork_BMSBLDD() As DataTable
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSBLDD(MyTable)
            SetJOSNDataGrid_BMSBLDD(MyTable)

            ' Must match the BMSBLDD_i80_A0 source that Button1_Click enables.
            MyTable.TableName = "BMSBLDD_i80_A0"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSBLDD 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Function
    ''' <summary>
    ''' All persons are loaded, ordered by person_seq, with one table row each.
    ''' </summary>
    Public Sub SetJOSNDataGrid_BMSBLDD(ByRef MyTable As DataTable)
        ' One table row per BMSBLDD person in person_seq order, with each story code replaced by
        ' its STC description.
        Dim dataBMSBLDD As DataSet = New DataSet
        Dim sBMSBLDD_sql As String = "SELECT * from BMSBLDD WHERE INDEX_KEY=? order by person_seq "


        ' connection4 is opened only in this method, so no other builder can hold it open at the
        ' same time.
        connection4.Open()
        Dim sqlDA As New OleDbDataAdapter(sBMSBLDD_sql, connection4)
        sqlDA.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)


        sqlDA.Fill(dataBMSBLDD)
        sqlDA.Dispose()
        For Each row As System.Data.DataRow In dataBMSBLDD.Tables(0).Rows
            Dim S_STORY_CODE As String = ""
            ' An empty code skips the lookup and leaves the description "". Substring(0, 1) would
            ' throw on an empty string.
            If row.Item("STORY_CODE").ToString().Equals("") Then
                S_STORY_CODE = ""
            Else
                ' The first character of the code is the BLDCODE CODE_SEQ and the rest is SUB_SEQ.
                ' "A12" looks up CODE_SEQ 'A' with SUB_SEQ '12', and a one-character code looks up
                ' an empty SUB_SEQ.
                S_STORY_CODE = GetBLDCODE_DESC(" CODE_TYPE='STC' AND CODE_SEQ='" & row.Item("STORY_CODE").ToString().Substring(0, 1) & "' AND SUB_SEQ = '" & row.Item("STORY_CODE").ToString().Remove(0, 1) & "'")
            End If
            ' The other five values are copied raw through ToString, so null areas and locations
            ' print as empty text.
            MyTable.Rows.Add(New Object() {row.Item("INDEX_KEY").ToString(), S_STORY_CODE, row.Item("STORY_AREA_OLD").ToString(), row.Item("STORY_AREA_NEW").ToString(), row.Item("STORY_LOCATE").ToString(), row.Item("STORY_USAGE_NEW_DESC").ToString()})
        Next
        connection4.Close()

    End Sub

    ''' <summary>
    ''' Seven String columns, each limited to 100 characters except INDEX_KEY, in the order
    ''' SetJOSNDataGrid_BMSBLD_BLK supplies them.
    ''' </summary>
    Public Sub SetDataGridPrivate_BMSBLD_BLK(ByRef MyTable As DataTable)
        Dim MyDataColumn As DataColumn


        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "INDEX_KEY"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' STAIR_CODE holds the STC description looked up from the raw code, not the code itself.
        MyDataColumn.ColumnName = "STAIR_CODE"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BLK_NAME"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BLK_CLASS"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BLK_PLACE"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BLK_NUM"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BLK_UNIT"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)
    End Sub
    ''' <summary>
    ''' Works like PrintWork_BMSBLDD: a failure shows its message and yields Nothing, which then
    ''' makes Button1_Click's Tables.Add throw.
    ''' </summary>
    Public Function PrintWork_BMSBLD_BLK() As DataTable
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSBLD_BLK(MyTable)
            SetJOSNDataGrid_BMSBLD_BLK(MyTable)

            MyTable.TableName = "BMSBLD_BLK_i80_A0"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSBLD_BLK 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Function
    ''' <summary>
    ''' STAIR_CODE is resolved in the STC code table in the same way as story codes.
    ''' </summary>
    Public Sub SetJOSNDataGrid_BMSBLD_BLK(ByRef MyTable As DataTable)
        ' One row per BMSBLD_BLK row, ordered by person_seq. Apart from the stair code, all values
        ' are copied raw through ToString.
        Dim dataBMSBLD_BLK As DataSet = New DataSet
        Dim sBMSBLD_BLK_sql As String = "SELECT * from BMSBLD_BLK WHERE INDEX_KEY=? order by person_seq "

        ' connection5 is opened only in this method.
        connection5.Open()

        Dim sqlDA As New OleDbDataAdapter(sBMSBLD_BLK_sql, connection5)
        sqlDA.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)

        sqlDA.Fill(dataBMSBLD_BLK)
        sqlDA.Dispose()
        For Each row As System.Data.DataRow In dataBMSBLD_BLK.Tables(0).Rows
            Dim S_STAIR_CODE As String = ""
            ' The same empty-code guard as for story codes keeps Substring(0, 1) away from an
            ' empty string.
            If row.Item("STAIR_CODE").ToString().Equals("") Then
                S_STAIR_CODE = ""
            Else
                S_STAIR_CODE = GetBLDCODE_DESC(" CODE_TYPE='STC' AND CODE_SEQ='" & row.Item("STAIR_CODE").ToString().Substring(0, 1) & "' AND SUB_SEQ = '" & row.Item("STAIR_CODE").ToString().Remove(0, 1) & "'")
            End If
            MyTable.Rows.Add(New Object() {row.Item("INDEX_KEY").ToString(), S_STAIR_CODE, row.Item("BLK_NAME").ToString(), row.Item("BLK_CLASS").ToString(), row.Item("BLK_PLACE").ToString(),
                   row.Item("BLK_NUM").ToString(), row.Item("BLK_UNIT").ToString()})
        Next
        connection5.Close()

    End Sub

    ''' <summary>
    ''' Returns the CODE_DESC of the last BLDCODE row matching the caller's WHERE text. It returns
    ''' "" when nothing matches, and also after showing the message when the query fails. It opens
    ''' and closes connection0 on every call, so connection0 must be closed whenever this is called.
    ''' </summary>
    Public Function GetBLDCODE_DESC(s_sql_where As String)
        ' S_CODE_DESC keeps "" unless at least one row is read. That is how both "not found" and
        ' "query failed" end up as an empty description.
        Dim S_CODE_DESC = ""
        Dim sqlDA As OleDbDataAdapter
        Dim sSQL As String

        Try
            ' If connection0 were already open, Open would throw. The Catch would then close it,
            ' show the message, and the call would return "".
            connection0.Open()
            sSQL = "SELECT CODE_DESC FROM BLDCODE WHERE " & s_sql_where & ""

            If sSQL Is Nothing Then
                sSQL = ""
            End If
            ' The query text is used exactly as built. No parameters are bound, so the caller's
            ' WHERE text must carry its own quotes around each code.
            sqlDA = New OleDbDataAdapter(sSQL, connection0)
            Dim DsMyDataSet = New DataSet
            ' connection0 was open before the call, so Fill keeps it open. All matching rows come
            ' back at once into the new DataSet.
            sqlDA.Fill(DsMyDataSet)
            ' With several matches, the last row read wins.
            For Each row As System.Data.DataRow In DsMyDataSet.Tables(0).Rows
                S_CODE_DESC = row.Item("CODE_DESC").ToString()
            Next
            ' The success path closes the connection here and the failure path closes it in the
            ' Catch, so connection0 is closed again whenever the function returns.
            connection0.Close()
            sqlDA.Dispose()
        Catch ex As Exception
            connection0.Close()
            ' The message shows only the provider's error text, with no caption, and the lookup
            ' yields an empty description.
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString)
        End Try
        ' No return type is declared, so the function returns an Object holding a String. Callers
        ' store it in String variables or join results with + and &, and late binding resolves
        ' both as text.
        Return S_CODE_DESC
    End Function

#End Region


    ''' <summary>
    ''' Builds the C21_1_E1 form. Its file names are fixed and do not depend on TYPE.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Builds the C21_1_E1 form from three tables: the single BMSP01 applicant row, the
        ' BMSSTAIR floor rows and the memo rows.
        SetDBconnection()

        Try
            Dim SaveFilePath As String = SystemPath & "\i80print"
            If Not System.IO.Directory.Exists(SaveFilePath) Then
                My.Computer.FileSystem.CreateDirectory(SaveFilePath)
            End If

            Dim SaveFilePathPDF As String = SystemPath & "\i80pdf"
            If Not System.IO.Directory.Exists(SaveFilePathPDF) Then
                My.Computer.FileSystem.CreateDirectory(SaveFilePathPDF)
            End If


            connectionA0.Close()

            ' The order matters. PrintWork_C21_1_E1 must close connectionA1 before
            ' PrintWorkBMSSSTAIR_C21_1_E1 opens it again, and the memo builder after them uses
            ' connectionA2.
            PrintTableWork_C21_1_E1 = PrintWork_C21_1_E1()
            PrintTableWork_BMSSTAIR_C21_1_E1 = PrintWorkBMSSSTAIR_C21_1_E1()
            PrintTableWork_BMSMEMO_C21_1_E1 = PrintWorkBMSMEMO_C21_1_E1()

            Dim report1 = New FastReport.Report
            report1.Load(SystemPath & "\fsrp\renovation_i80_C21_1_E1.frx")


            ' Each table gets its own DataSet, as in Button1_Click. A builder that returned
            ' Nothing makes its Tables.Add throw, and the outer handler shows the error.
            Dim ds1 As New DataSet()
            ds1.Tables.Add(PrintTableWork_C21_1_E1)

            Dim ds2 As New DataSet()
            ds2.Tables.Add(PrintTableWork_BMSSTAIR_C21_1_E1)

            Dim ds3 As New DataSet()
            ds3.Tables.Add(PrintTableWork_BMSMEMO_C21_1_E1)

            ' The three names enabled below are the TableName values set by the builders. The
            ' C21_1_E1 template must define data sources under exactly these names.
            report1.RegisterData(ds1)
            report1.GetDataSource("BMSP01_i80_C21_1_E1").Enabled = True

            report1.RegisterData(ds2)
            report1.GetDataSource("BMSSTAIR_i80_C21_1_E1").Enabled = True

            report1.RegisterData(ds3)
            report1.GetDataSource("BMSMEMO_i80_C21_1_E1").Enabled = True


            ' Prepare runs after all three sources are enabled, so the form is laid out with the
            ' applicant, floor and memo data together.
            report1.Prepare()
            Dim converter As FastReport.Export.Image.ImageExport = New FastReport.Export.Image.ImageExport
            converter.Resolution = 250
            ' Written at the same 250 dpi as the other forms, under a fixed name in i80print.
            report1.Export(converter, SystemPath & "\i80print\renovation_i80_C21_1_E1.png")

            ' The old output is deleted first because Rename fails when the target exists.
            ' File.Delete does nothing when the file is absent.
            IO.File.Delete(SystemPath & "\i80print\renovation_i80_C21_1_E1.0.png")

            ' Unlike Button1_Click, there is no inner Catch here. A failed rename goes straight to
            ' the outer handler, which skips Dispose and Me.Close.
            Rename(SystemPath & "\i80print\renovation_i80_C21_1_E1.png", SystemPath & "\i80print\renovation_i80_C21_1_E1.0.png")


            ds1 = Nothing
            report1.Dispose()

            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#Region " 處理產生資料 "
    ''' <summary>
    ''' Builds the applicant table. PrintWork_I40_17 calls the same two methods, so both forms get
    ''' identical data under different table names.
    ''' </summary>
    Public Function PrintWork_C21_1_E1() As DataTable
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSP01(MyTable)
            SetJOSNDataGrid_BMSP01(MyTable)

            ' Must match the BMSP01_i80_C21_1_E1 source enabled in Button2_Click.
            MyTable.TableName = "BMSP01_i80_C21_1_E1"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSP01_i80_C21_1_E1 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Column order here is the positional order used by Rows.Add in SetJOSNDataGrid_BMSP01. Both
    ''' the C21_1_E1 and I40_17 tables use this layout.
    ''' </summary>
    Public Sub SetDataGridPrivate_BMSP01(ByRef MyTable As DataTable)
        ' 25 String columns grouped by source: seven from BMSP01, eight from BMSP02, four from
        ' BMSLAN and three from BMSBASE, followed by three composed descriptions. The Rows.Add
        ' array in SetJOSNDataGrid_BMSP01 follows the same groups.
        Dim MyDataColumn As DataColumn

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "INDEX_KEY"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP01_CNAME"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP01_IDENTIFY_NO"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP01_TEL_NO"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' The three address columns take composed address lines of up to 200 characters each: zone
        ' code, zone description and street parts.
        MyDataColumn.ColumnName = "BMSP01_O_ADDR"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP01_H_ADDR"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP01_ADDR"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP02_OFFICE_NAME"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)


        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP02_C_NAME"
        MyDataColumn.MaxLength = 120
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' BMSP02_COM_ID_WORD keeps the raw word code. The composed company ID goes into
        ' BMSP02_COM_ID_WORD_DESC near the end.
        MyDataColumn.ColumnName = "BMSP02_COM_ID_WORD"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP02_COM_ID_NO"
        MyDataColumn.MaxLength = 60
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP02_COM_ID_NO1"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)


        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP02_TEL_NO"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP02_COM_ZIP"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP02_COM_ADDRESS"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSLAN_DIST"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSLAN_SECTION"
        MyDataColumn.MaxLength = 30
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSLAN_ROAD_NO1"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSLAN_ROAD_NO2"
        MyDataColumn.MaxLength = 10
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' This column receives up to three KIN descriptions joined with "、" by combstr, not a raw
        ' code.
        MyDataColumn.ColumnName = "BMSBASE_USE_CATEGORY_CODE1"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)


        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSBASE_LICENSE"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSBASE_LICENSE_OLD"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' The zone description for BMSP02_COM_ZIP allows only 50 characters, half the limit of the
        ' other descriptions in this table.
        MyDataColumn.ColumnName = "BMSP02_COM_ZIP_DESC"
        MyDataColumn.MaxLength = 50
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSP02_COM_ID_WORD_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' BMSLAN_DIST_DESC holds the whole composed land line from GetBMSLAN: zone, section, lot
        ' number and 地號.
        MyDataColumn.ColumnName = "BMSLAN_DIST_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)
    End Sub
    ''' <summary>
    ''' Reads only the first person (person_seq = 1) into the shared fsetBMSP0102Data.
    ''' </summary>
    Public Sub GetBMSP02()
        ' Adds the BMSP02 fields for person 1 to fsetBMSP0102Data: office and contact names, the
        ' raw and composed company ID, the phone, and the zip with its description. It adds no
        ' table row itself.
        Dim sqlDA2_1 As OleDbDataAdapter
        Dim sSQL As String
        Try
            connection2.Open()
            ' Only person_seq 1 is read. With no such row, none of the BMSP02 fields is touched.
            sSQL = "SELECT * FROM BMSP02 WHERE INDEX_KEY=? AND person_seq =1 "


            sqlDA2_1 = New OleDbDataAdapter(sSQL, connection0)
            sqlDA2_1.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)
            Dim DsMyDataSet = New DataSet
            sqlDA2_1.Fill(DsMyDataSet)
            For Each row As System.Data.DataRow In DsMyDataSet.Tables(0).Rows
                fsetBMSP0102Data.FBMSP02_OFFICE_NAME = row.Item("OFFICE_NAME").ToString()
                fsetBMSP0102Data.FBMSP02_C_NAME = row.Item("CNAME").ToString()
                ' The description is stored first and then extended below into the full ID, so
                ' this lookup must stay ahead of that step.
                fsetBMSP0102Data.FBMSP02_COM_ID_WORD_DESC = GetBLDCODE_DESC("code_type='WORD' AND CODE_SEQ='" & row.Item("COM_ID_WORD").ToString() & "'")
                fsetBMSP0102Data.FBMSP02_COM_ID_WORD = row.Item("COM_ID_WORD").ToString()
                fsetBMSP0102Data.FBMSP02_COM_ID_NO = row.Item("COM_ID_NO").ToString()
                fsetBMSP0102Data.FBMSP02_COM_ID_NO1 = row.Item("COM_ID_NO1").ToString()

                ' The word description from the lookup above is extended in place with 字第, the
                ' area and the number, without zero padding. Word "X", area "A", number "12" and
                ' NO1 "3" give "X字第A12-3號".
                If row.Item("COM_ID_NO1").ToString().Equals("") Then
                    fsetBMSP0102Data.FBMSP02_COM_ID_WORD_DESC = fsetBMSP0102Data.FBMSP02_COM_ID_WORD_DESC & "字第" & row.Item("COM_ID_AREA").ToString() & row.Item("COM_ID_NO").ToString() & "號"
                Else
                    fsetBMSP0102Data.FBMSP02_COM_ID_WORD_DESC = fsetBMSP0102Data.FBMSP02_COM_ID_WORD_DESC & "字第" & row.Item("COM_ID_AREA").ToString() & row.Item("COM_ID_NO").ToString() & "-" & row.Item("COM_ID_NO1").ToString() & "號"
                End If

                fsetBMSP0102Data.FBMSP02_TEL_NO = row.Item("TEL_NO").ToString()
                fsetBMSP0102Data.FBMSP02_COM_ZIP = row.Item("COM_ZIP").ToString()
                fsetBMSP0102Data.FBMSP02_COM_ZIP_DESC = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("COM_ZIP").ToString() & "'")
                fsetBMSP0102Data.FBMSP02_COM_ADDRESS = row.Item("COM_ADDRESS").ToString()

            Next
            connection2.Close()
            sqlDA2_1.Dispose()
        Catch ex As Exception
            ' A failure shows the message and returns. SetJOSNDataGrid_BMSP01 still goes on to add
            ' its row, using whatever fields had been set by then.
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the land-lot fields of person 1 to fsetBMSP0102Data: the raw district, section and lot
    ''' numbers, plus one composed description line.
    ''' </summary>
    Public Sub GetBMSLAN()
        Dim sqlDA3_1 As OleDbDataAdapter
        Dim sSQL As String
        Try
            connection3.Open()
            ' As with BMSP02, only person_seq 1 is read, and if there is no such row these fields
            ' keep their earlier values.
            sSQL = "SELECT * FROM BMSLAN WHERE INDEX_KEY=? AND person_seq =1 "
            sqlDA3_1 = New OleDbDataAdapter(sSQL, connection3)
            sqlDA3_1.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)
            Dim DsMyDataSet = New DataSet
            sqlDA3_1.Fill(DsMyDataSet)
            For Each row As System.Data.DataRow In DsMyDataSet.Tables(0).Rows
                fsetBMSP0102Data.FBMSLAN_DIST = row.Item("DIST").ToString()
                fsetBMSP0102Data.FBMSLAN_SECTION = row.Item("SECTION").ToString()
                fsetBMSP0102Data.FBMSLAN_ROAD_NO1 = row.Item("ROAD_NO1").ToString()
                fsetBMSP0102Data.FBMSLAN_ROAD_NO2 = row.Item("ROAD_NO2").ToString()
                ' Each branch runs two lookups per row: the ZON description of DIST, then the SEC
                ' description keyed by both DIST and SECTION. With ROAD_NO1 "123" and an empty
                ' ROAD_NO2, the line ends in "123地號".
                If row.Item("ROAD_NO2").ToString().Equals("") Then
                    ' The land line is the zone description, then the section description, then
                    ' the lot number, then 地號. ROAD_NO1 "123" and ROAD_NO2 "4" end in "123-4地號".
                    fsetBMSP0102Data.FBMSLAN_DIST_DESC = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("DIST").ToString() & "'") +
                            GetBLDCODE_DESC("code_type='SEC' AND CODE_SEQ='" & row.Item("DIST").ToString() & "' AND SUB_SEQ='" & row.Item("SECTION").ToString() & "'") +
                            row.Item("ROAD_NO1").ToString() + "地號"

                Else
                    fsetBMSP0102Data.FBMSLAN_DIST_DESC = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("DIST").ToString() & "'") +
                            GetBLDCODE_DESC("code_type='SEC' AND CODE_SEQ='" & row.Item("DIST").ToString() & "' AND SUB_SEQ='" & row.Item("SECTION").ToString() & "'") +
                            row.Item("ROAD_NO1").ToString() + "-" + row.Item("ROAD_NO2").ToString() + "地號"
                End If

            Next
            connection3.Close()
            sqlDA3_1.Dispose()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Joins up to three texts with "、" and skips an empty second or third text. The first is
    ''' always kept, so ("a", "", "c") gives "a、c" and ("", "b", "") gives "、b".
    ''' </summary>
    Private Function combstr(code1 As String, code2 As String, code3 As String) As String
        Dim stmp As String = ""
        stmp = code1
        ' A non-zero Length converts to True here, so only an empty string is skipped.
        If code2.Length Then
            ' Each later part is preceded by "、", so ("a", "b", "c") gives "a、b、c".
            stmp = stmp & "、" & code2
        End If
        If code3.Length Then
            stmp = stmp & "、" & code3
        End If
        Return stmp
    End Function
    ''' <summary>
    ''' Adds three BMSBASE values to fsetBMSP0102Data: the joined use-category descriptions and the
    ''' two licence texts.
    ''' </summary>
    Public Sub GetBMSBASE()
        Dim sqlDA1_1 As OleDbDataAdapter
        Dim sSQL As String

        Try
            connection1.Open()
            ' There is no person_seq filter here. If several BMSBASE rows share the key, the last
            ' row's values are the ones kept.
            sSQL = "SELECT * FROM BMSBASE WHERE INDEX_KEY=? "
            sqlDA1_1 = New OleDbDataAdapter(sSQL, connection1)
            sqlDA1_1.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)
            Dim DsMyDataSet = New DataSet
            sqlDA1_1.Fill(DsMyDataSet)
            For Each row As System.Data.DataRow In DsMyDataSet.Tables(0).Rows
                ' These I80 lookups filter BLDCODE by SUB_SEQ1='I80'. An empty code is still
                ' looked up and contributes "" when nothing matches.
                Dim code1_1 As String = GetBLDCODE_DESC(" CODE_TYPE='KIN' AND SUB_SEQ1='I80' AND CODE_SEQ='" & row.Item("USE_CATEGORY_CODE1").ToString() & "'")
                Dim code2_1 As String = GetBLDCODE_DESC(" CODE_TYPE='KIN' AND SUB_SEQ1='I80' AND CODE_SEQ='" & row.Item("USE_CATEGORY_CODE2").ToString() & "'")
                Dim code3_1 As String = GetBLDCODE_DESC(" CODE_TYPE='KIN' AND SUB_SEQ1='I80' AND CODE_SEQ='" & row.Item("USE_CATEGORY_CODE3").ToString() & "'")

                ' Found descriptions "D1", "" and "D3" give "D1、D3". If only the first lookup
                ' comes back empty, the result starts with "、".
                fsetBMSP0102Data.FBMSBASE_USE_CATEGORY_CODE1 = combstr(code1_1, code2_1, code3_1)
                fsetBMSP0102Data.FBMSBASE_LICENSE = row.Item("LICENSE_USE").ToString()
                fsetBMSP0102Data.FBMSBASE_LICENSE_OLD = row.Item("LICENSE_OLD").ToString()

            Next
            connection1.Close()
            sqlDA1_1.Dispose()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Builds one address line from its parts. For example, ADD1 "X路", ADD2 "一段", ADD3 "5", ADD5
    ''' "12", ADD6_1 "1" and ADD7 "3" give "X路一段5巷12號之1, 3樓". Empty parts add nothing and s_ADD9
    ''' takes no part in the result.
    ''' </summary>
    Public Function combAddr(s_ADD1 As String, s_ADD2 As String, s_ADD3 As String, s_ADD4 As String, s_ADD5 As String, s_ADD6 As String, s_ADD6_1 As String, s_ADD7 As String, s_ADD7_1 As String, s_ADD8 As String, s_ADD9 As String)
        ' Parts are appended in a fixed order, each only when non-empty: street parts, lane,
        ' alley, number, the 之 suffix, floor, floor suffix and room. No return type is declared,
        ' so the result comes back as an Object holding the String.
        Dim return_Str As String = ""

        ' The first two parts are appended as given, with no suffix added to either.
        return_Str = return_Str + s_ADD1 + s_ADD2
        ' A lane number gets 巷, so "5" gives "5巷".
        If s_ADD3 <> "" Then
            return_Str = return_Str + s_ADD3 & "巷"
        End If
        If s_ADD4 <> "" Then
            ' If the lane part already contains 弄 or 衖, it is used as given. Otherwise 弄 is
            ' appended, so "7" becomes "7弄" and "7弄" stays "7弄".
            Dim sAry As String() = s_ADD4.Split("弄")
            Dim sAry2 As String() = s_ADD4.Split("衖")
            If sAry.Length > 1 Or sAry2.Length > 1 Then
                return_Str = return_Str + s_ADD4
            Else
                return_Str = return_Str + s_ADD4 & "弄"
            End If
        End If
        ' 01-2 巷弄統編
        If s_ADD5 <> "" And s_ADD6 <> "" Then
            ' Two number parts give the form "5-6號". A second part with no first part is dropped
            ' entirely.
            return_Str = return_Str + s_ADD5 & "-" & s_ADD6 & "號"
        ElseIf s_ADD5 <> "" And s_ADD6 = "" Then
            return_Str = return_Str + s_ADD5 & "號"
        End If
        'ADD6-1號
        If s_ADD6_1 <> "" Then
            ' ", " is added after the 之 suffix only when a floor, floor suffix or room part
            ' follows, so the line never ends with a separator.
            If s_ADD7 = "" And s_ADD7_1 = "" And s_ADD8 = "" Then
                return_Str = return_Str & "之" & s_ADD6_1
            Else
                return_Str = return_Str & "之" & s_ADD6_1 & ", "
            End If

        End If
        '03-1樓
        If s_ADD7 <> "" Then
            ' A floor starting with an upper-case "B" is a basement level: "B2" becomes "地下2層",
            ' while "3" becomes "3樓". A lower-case "b" takes the plain floor branch.
            If s_ADD7.Substring(0, 1) = "B" Then
                ' A bare "B" gives "地下層", because Substring(1) on a one-character string returns
                ' "".
                return_Str = return_Str & "地下" & s_ADD7.Substring(1) & "層"
            Else
                return_Str = return_Str & s_ADD7 & "樓"
            End If
        End If
        '03-2樓之號
        If s_ADD7_1 <> "" Then
            ' A floor suffix "2" with no room gives "之2". With a room it gives "之2, ", and the
            ' room follows after the separator.
            If s_ADD8 = "" Then
                return_Str = return_Str & "之" & s_ADD7_1
            Else
                return_Str = return_Str & "之" & s_ADD7_1 & ", "
            End If
        End If
        '04 室號
        If s_ADD8 <> "" Then
            ' A room part that contains 附 is used as given. Any other value gets 室 appended, so
            ' "5" becomes "5室".
            Dim sAry As String() = s_ADD8.Split("附")
            If sAry.Length = 1 Then
                return_Str = return_Str & s_ADD8 & "室"
            Else
                ' A room value such as "附1" contains 附, so it is appended unchanged.
                return_Str = return_Str & s_ADD8
            End If
        End If
        ' ADD1 "X路", ADD4 "7", ADD5 "12" and ADD7 "B1", with all other parts empty, give
        ' "X路7弄12號地下1層".
        Return return_Str
    End Function
    ''' <summary>
    ''' Builds the single applicant row. BMSP01 person 1 supplies the name, ID, phone and three
    ''' composed addresses. The three helpers then fill the BMSP02, BMSLAN and BMSBASE parts of the
    ''' shared fsetBMSP0102Data, and one row goes into the table. Exactly one row is added even when
    ''' BMSP01 has no match.
    ''' </summary>
    Public Sub SetJOSNDataGrid_BMSP01(ByRef MyTable As DataTable)

        Dim dataBMSP01 As DataSet = New DataSet
        Dim sBMSP01_sql As String = "SELECT A.*  from BMSP01 A  WHERE A.INDEX_KEY=? AND person_seq =1 "

        ' connectionA1 stays open across the loop and the three helper calls. None of the helpers
        ' opens connectionA1, so they do not collide with it.
        connectionA1.Open()

        Dim sqlDA0_1_1 As New OleDbDataAdapter(sBMSP01_sql, connectionA1)
        sqlDA0_1_1.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)

        sqlDA0_1_1.Fill(dataBMSP01)
        sqlDA0_1_1.Dispose()

        ' 取出 0 張資料表的所有資料列，並利用迴圈逐列讀出
        For Each row As System.Data.DataRow In dataBMSP01.Tables(0).Rows
            ' The fields land in the shared fsetBMSP0102Data, and one table row is added after the
            ' loop. If several rows match, the last one's values are used.
            fsetBMSP0102Data.FBMSP01_INDEX_KEY = row.Item("INDEX_KEY").ToString()
            fsetBMSP0102Data.FBMSP01_CNAME = row.Item("CNAME").ToString()
            fsetBMSP0102Data.FBMSP01_IDENTIFY_NO = row.Item("IDENTIFY_NO").ToString()
            fsetBMSP0102Data.FBMSP01_TEL_NO = row.Item("TEL_NO").ToString()


            ' Each of the three addresses costs one ZON lookup for its zone code, made just before
            ' its line is composed.
            Dim sADD1 As String = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("O_ADDRADR").ToString() & "'")
            ' The address line is the raw zone code, then its BLDCODE description, then the
            ' combined street parts. The code is printed as well as its description.
            fsetBMSP0102Data.FBMSP01_O_ADDR = row.Item("O_ADDRADR").ToString() + sADD1 + combAddr(row.Item("O_ADDRAD1").ToString(), row.Item("O_ADDRAD2").ToString(),
                                                                              row.Item("O_ADDRAD3").ToString(), row.Item("O_ADDRAD4").ToString(),
                                                                              row.Item("O_ADDRAD5").ToString(), row.Item("O_ADDRAD6").ToString(),
                                                                              row.Item("O_ADDRAD6_1").ToString(), row.Item("O_ADDRAD7").ToString(),
                                                                              row.Item("O_ADDRAD7_1").ToString(), row.Item("O_ADDRAD8").ToString(),
                                                                              row.Item("O_ADDRAD9").ToString())
            ' The household address follows the same shape as the one above, built from the
            ' H_-prefixed columns.
            Dim sADD2 As String = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("H_ADDRADR").ToString() & "'")
            fsetBMSP0102Data.FBMSP01_H_ADDR = row.Item("H_ADDRADR").ToString() + sADD2 + combAddr(row.Item("H_ADDRAD1").ToString(), row.Item("H_ADDRAD2").ToString(),
                                                                              row.Item("H_ADDRAD3").ToString(), row.Item("H_ADDRAD4").ToString(),
                                                                              row.Item("H_ADDRAD5").ToString(), row.Item("H_ADDRAD6").ToString(),
                                                                              row.Item("H_ADDRAD6_1").ToString(), row.Item("H_ADDRAD7").ToString(),
                                                                              row.Item("H_ADDRAD7_1").ToString(), row.Item("H_ADDRAD8").ToString(),
                                                                              row.Item("H_ADDRAD9").ToString())
            ' The third address uses the unprefixed ADDR columns in the same way. A zone "Z1"
            ' described as "D", with street part "X路", gives "Z1DX路".
            Dim sADD3 As String = GetBLDCODE_DESC("code_type='ZON' AND CODE_SEQ='" & row.Item("ADDRADR").ToString() & "'")
            fsetBMSP0102Data.FBMSP01_ADDR = row.Item("ADDRADR").ToString() + sADD3 + combAddr(row.Item("ADDRAD1").ToString(), row.Item("ADDRAD2").ToString(),
                                                                              row.Item("ADDRAD3").ToString(), row.Item("ADDRAD4").ToString(),
                                                                              row.Item("ADDRAD5").ToString(), row.Item("ADDRAD6").ToString(),
                                                                              row.Item("ADDRAD6_1").ToString(), row.Item("ADDRAD7").ToString(),
                                                                              row.Item("ADDRAD7_1").ToString(), row.Item("ADDRAD8").ToString(),
                                                                              row.Item("ADDRAD9").ToString())

        Next
        ' These three calls fill the remaining BMSP02, BMSLAN and BMSBASE fields of
        ' fsetBMSP0102Data. They must run before the Rows.Add below reads them. A call that finds
        ' no row leaves the earlier values in place.
        GetBMSP02()
        GetBMSLAN()
        GetBMSBASE()
        ' The positional order must match SetDataGridPrivate_BMSP01 column by column.
        MyTable.Rows.Add(New Object() {fsetBMSP0102Data.FBMSP01_INDEX_KEY, fsetBMSP0102Data.FBMSP01_CNAME, fsetBMSP0102Data.FBMSP01_IDENTIFY_NO, fsetBMSP0102Data.FBMSP01_TEL_NO, fsetBMSP0102Data.FBMSP01_O_ADDR,
                                       fsetBMSP0102Data.FBMSP01_H_ADDR, fsetBMSP0102Data.FBMSP01_ADDR,
                                       fsetBMSP0102Data.FBMSP02_OFFICE_NAME, fsetBMSP0102Data.FBMSP02_C_NAME, fsetBMSP0102Data.FBMSP02_COM_ID_WORD, fsetBMSP0102Data.FBMSP02_COM_ID_NO, fsetBMSP0102Data.FBMSP02_COM_ID_NO1, fsetBMSP0102Data.FBMSP02_TEL_NO, fsetBMSP0102Data.FBMSP02_COM_ZIP, fsetBMSP0102Data.FBMSP02_COM_ADDRESS,
                                       fsetBMSP0102Data.FBMSLAN_DIST, fsetBMSP0102Data.FBMSLAN_SECTION, fsetBMSP0102Data.FBMSLAN_ROAD_NO1, fsetBMSP0102Data.FBMSLAN_ROAD_NO2,
                                       fsetBMSP0102Data.FBMSBASE_USE_CATEGORY_CODE1, fsetBMSP0102Data.FBMSBASE_LICENSE, fsetBMSP0102Data.FBMSBASE_LICENSE_OLD, fsetBMSP0102Data.FBMSP02_COM_ZIP_DESC, fsetBMSP0102Data.FBMSP02_COM_ID_WORD_DESC, fsetBMSP0102Data.FBMSLAN_DIST_DESC})
        ' Closing here lets PrintWorkBMSSSTAIR_C21_1_E1, which Button2_Click runs next, open
        ' connectionA1 again without an error.
        connectionA1.Close()
    End Sub

    'connectionA1
    Public Function PrintWorkBMSSSTAIR_C21_1_E1() As DataTable
        ' Builds the C21_1_E1 floor table, one row per BMSSTAIR row, with no total row.
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSSSTAIR(MyTable)
            SetJOSNDataGrid_BMSSSTAIR(MyTable)

            ' Must match the BMSSTAIR_i80_C21_1_E1 source enabled in Button2_Click.
            MyTable.TableName = "BMSSTAIR_i80_C21_1_E1"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSSTAIR_C21_1_E1 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Eleven String columns. Their order differs from the I40 stair table, so the two Rows.Add
    ''' arrays cannot be swapped.
    ''' </summary>
    Public Sub SetDataGridPrivate_BMSSSTAIR(ByRef MyTable As DataTable)
        Dim MyDataColumn As DataColumn

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "INDEX_KEY"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_CODE"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_ARCE_OLD"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' The _DESC columns receive up to three descriptions joined with "、". The code columns
        ' receive up to three codes joined the same way after every "00" is removed.
        MyDataColumn.ColumnName = "BMSSTAIR_USAGE_CODE1_DESC_OLD"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_USAGE_CODE1_OLD"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_AREA"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_USAGE_CODE1_DESC"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_USAGE_CODE1"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        'I40
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_CODE_TEAR"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_HEIGHT_TEAR"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_AREA_TEAR"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

    End Sub
    ''' <summary>
    ''' One row per BMSSTAIR row in person_seq order. Story codes are looked up in STC, the three
    ''' usage descriptions and codes are joined by combstr, and the tear area and height are copied
    ''' raw.
    ''' </summary>
    Public Sub SetJOSNDataGrid_BMSSSTAIR(ByRef MyTable As DataTable)
        Dim dataBMSSTAIR As DataSet = New DataSet
        Dim sBMSSTAIR_sql As String = "SELECT A.*  from BMSSTAIR A  WHERE A.INDEX_KEY=? order by person_seq"

        ' connectionA1 must be closed by the time this runs. That holds when
        ' SetJOSNDataGrid_BMSP01 has finished normally beforehand.
        connectionA1.Open()

        Dim sqlDA As New OleDbDataAdapter(sBMSSTAIR_sql, connectionA1)
        sqlDA.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)

        sqlDA.Fill(dataBMSSTAIR)
        sqlDA.Dispose()
        For Each row As System.Data.DataRow In dataBMSSTAIR.Tables(0).Rows
            Dim S_STORY_CODE As String = ""
            Dim S_STORY_CODE_TEAR As String = ""

            ' Both story-code lookups skip empty codes, which keeps Substring(0, 1) away from an
            ' empty string.
            If row.Item("STORY_CODE").ToString().Equals("") Then
                S_STORY_CODE = ""
            Else
                S_STORY_CODE = GetBLDCODE_DESC(" CODE_TYPE='STC' AND CODE_SEQ='" & row.Item("STORY_CODE").ToString().Substring(0, 1) & "' AND SUB_SEQ = '" & row.Item("STORY_CODE").ToString().Remove(0, 1) & "'")
            End If

            If row.Item("STORY_CODE_TEAR").ToString().Equals("") Then
                S_STORY_CODE_TEAR = ""
            Else
                S_STORY_CODE_TEAR = GetBLDCODE_DESC(" CODE_TYPE='STC' AND CODE_SEQ='" & row.Item("STORY_CODE_TEAR").ToString().Substring(0, 1) & "' AND SUB_SEQ = '" & row.Item("STORY_CODE_TEAR").ToString().Remove(0, 1) & "'")
            End If

            fsetBMSSTAIRData.FBMSSTAIR_INDEX_KEY = row.Item("INDEX_KEY").ToString()
            fsetBMSSTAIRData.FBMSSTAIR_STORY_CODE = S_STORY_CODE
            fsetBMSSTAIRData.FBMSSTAIR_STORY_ARCE_OLD = row.Item("STORY_AREA_OLD").ToString()
            fsetBMSSTAIRData.FBMSSTAIR_USAGE_CODE1_DESC_OLD = combstr(row.Item("USAGE_CODE1_DESC_OLD").ToString(), row.Item("USAGE_CODE2_DESC_OLD").ToString(), row.Item("USAGE_CODE3_DESC_OLD").ToString())
            ' Replace removes every "00" in the code, not just a trailing one. "A00" becomes "A",
            ' and "1001" becomes "11".
            fsetBMSSTAIRData.FBMSSTAIR_USAGE_CODE1_OLD = combstr(row.Item("USAGE_CODE1_OLD").ToString.Replace("00", ""), row.Item("USAGE_CODE2_OLD").ToString.Replace("00", ""), row.Item("USAGE_CODE3_OLD").ToString.Replace("00", ""))
            ' STORY_AREA and STORY_AREA_OLD are copied as text without rounding, unlike in the I40
            ' stair builder.
            fsetBMSSTAIRData.FBMSSTAIR_STORY_AREA = row.Item("STORY_AREA").ToString()
            fsetBMSSTAIRData.FBMSSTAIR_USAGE_CODE1_DESC = combstr(row.Item("USAGE_CODE1_DESC").ToString(), row.Item("USAGE_CODE2_DESC").ToString(), row.Item("USAGE_CODE3_DESC").ToString())
            fsetBMSSTAIRData.FBMSSTAIR_USAGE_CODE1 = combstr(row.Item("USAGE_CODE1").ToString.Replace("00", ""), row.Item("USAGE_CODE2").ToString.Replace("00", ""), row.Item("USAGE_CODE3").ToString.Replace("00", ""))

            fsetBMSSTAIRData.BMSSTAIR_STORY_CODE_TEAR = S_STORY_CODE_TEAR
            ' Only the tear story code is looked up. The tear area and height are copied as the
            ' database gives them.
            fsetBMSSTAIRData.BMSSTAIR_STORY_AREA_TEAR = row.Item("STORY_AREA_TEAR").ToString()
            fsetBMSSTAIRData.BMSSTAIR_STORY_HEIGHT_TEAR = row.Item("STORY_HEIGHT_TEAR").ToString()

            ' The three TEAR values follow in the table's column order: code, height, area.
            MyTable.Rows.Add(New Object() {fsetBMSSTAIRData.FBMSSTAIR_INDEX_KEY, fsetBMSSTAIRData.FBMSSTAIR_STORY_CODE, fsetBMSSTAIRData.FBMSSTAIR_STORY_ARCE_OLD, fsetBMSSTAIRData.FBMSSTAIR_USAGE_CODE1_DESC_OLD,
                                           fsetBMSSTAIRData.FBMSSTAIR_USAGE_CODE1_OLD, fsetBMSSTAIRData.FBMSSTAIR_STORY_AREA, fsetBMSSTAIRData.FBMSSTAIR_USAGE_CODE1_DESC, fsetBMSSTAIRData.FBMSSTAIR_USAGE_CODE1,
                                           fsetBMSSTAIRData.BMSSTAIR_STORY_CODE_TEAR, fsetBMSSTAIRData.BMSSTAIR_STORY_HEIGHT_TEAR, fsetBMSSTAIRData.BMSSTAIR_STORY_AREA_TEAR})
        Next
        connectionA1.Close()

    End Sub

    'connectionA2
    Public Function PrintWorkBMSMEMO_C21_1_E1() As DataTable
        ' Builds the memo table for C21_1_E1. SetJOSNDataGrid_BMSMEMO guarantees it at least one
        ' row.
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSMEMO(MyTable)
            SetJOSNDataGrid_BMSMEMO(MyTable)

            MyTable.TableName = "BMSMEMO_i80_C21_1_E1"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSMEMO_i80_C21_1_E1 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' A single DESE column of up to 200 characters. A longer memo makes Rows.Add throw, and the
    ''' builder then returns Nothing.
    ''' </summary>
    Public Sub SetDataGridPrivate_BMSMEMO(ByRef MyTable As DataTable)
        Dim MyDataColumn As DataColumn

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "DESE"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

    End Sub
    ''' <summary>
    ''' Reads every BMSMEMO row for the key in person_seq order and copies DESE into a table row of
    ''' its own.
    ''' </summary>
    Public Sub SetJOSNDataGrid_BMSMEMO(ByRef MyTable As DataTable)
        Dim dataBMSP04 As DataSet = New DataSet
        Dim sBMSMEMO_sql As String = "SELECT A.*  from BMSMEMO A  WHERE A.INDEX_KEY=? order by person_seq"

        ' connectionA2 is opened only in this method, but both the C21_1_E1 and I40 memo tables
        ' are built through it, in separate runs.
        connectionA2.Open()

        Dim sqlDA As New OleDbDataAdapter(sBMSMEMO_sql, connectionA2)
        sqlDA.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)

        sqlDA.Fill(dataBMSP04)
        sqlDA.Dispose()

        ' 取出 0 張資料表的所有資料列，並利用迴圈逐列讀出

        If dataBMSP04.Tables(0).Rows.Count = 0 Then
            ' With no memo rows, one empty row is still added so the report's memo source always
            ' has a row.
            fsetBMSMEMOData.FBMSMEMO_DESE = ""
            MyTable.Rows.Add(New Object() {fsetBMSMEMOData.FBMSMEMO_DESE})
        Else
            For Each row As System.Data.DataRow In dataBMSP04.Tables(0).Rows
                ' A null DESE becomes "" through ToString and still produces a row.
                fsetBMSMEMOData.FBMSMEMO_DESE = row.Item("DESE").ToString()

                MyTable.Rows.Add(New Object() {fsetBMSMEMOData.FBMSMEMO_DESE})
            Next
        End If
        connectionA2.Close()
    End Sub
#End Region


    ''' <summary>
    ''' Handles both I40 forms. Any TYPE other than "I40_17" loads and writes the 附表18 files.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Handles TYPE I40_17 and I40_18 the same way. It builds all six I40 tables, registers
        ' them under fixed names, loads the template chosen by strType, and writes one PNG renamed
        ' to .0.png.
        SetDBconnection()

        Try
            Dim SaveFilePath As String = SystemPath & "\i80print"
            If Not System.IO.Directory.Exists(SaveFilePath) Then
                My.Computer.FileSystem.CreateDirectory(SaveFilePath)
            End If

            Dim SaveFilePathPDF As String = SystemPath & "\i80pdf"
            If Not System.IO.Directory.Exists(SaveFilePathPDF) Then
                My.Computer.FileSystem.CreateDirectory(SaveFilePathPDF)
            End If


            connectionA0.Close()

            ' All six tables are built for both I40 forms, and each report uses the data sources
            ' it needs. The builders run strictly one after another because three of them share
            ' connectionA4 and two share connectionA1.
            PrintTableWork_I40_17 = PrintWork_I40_17()
            PrintTableWork_BMSMEMO_I40_17 = PrintWorkBMSMEMO_I40_17()
            PrintTableWork_BMSBASE_I40_17 = PrintWorkBMSBASE_I40_17()
            PrintTableWork_BMSSSTAIR_I40_17 = PrintWorkBMSSSTAIR_I40_17()
            PrintTableWork_BMSP03_I40_18 = PrintWorkBMSP03_I40_18()
            PrintTableWork_BMSP04_I40_18 = PrintWorkBMSP04_I40_18()

            Dim report1 = New FastReport.Report
            ' Only the exact text "I40_17" selects 附表17. Form1_Load sends only "I40_17" and
            ' "I40_18" here, so from the command line the Else branch means I40_18.
            If strType.Equals("I40_17") Then 'I40附表17
                report1.Load(SystemPath & "\fsrp\renovation_I40_17.frx")
            Else  'I40附表18
                report1.Load(SystemPath & "\fsrp\renovation_I40_18.frx")
            End If


            ' Each table gets its own DataSet. A builder that returned Nothing makes its
            ' Tables.Add throw, and then neither form is produced.
            Dim ds1 As New DataSet()
            ds1.Tables.Add(PrintTableWork_I40_17)

            Dim ds2 As New DataSet()
            ds2.Tables.Add(PrintTableWork_BMSSSTAIR_I40_17)

            Dim ds3 As New DataSet()
            ds3.Tables.Add(PrintTableWork_BMSMEMO_I40_17)

            Dim ds4 As New DataSet()
            ds4.Tables.Add(PrintTableWork_BMSBASE_I40_17)

            Dim ds5 As New DataSet()
            ds5.Tables.Add(PrintTableWork_BMSP03_I40_18)


            Dim ds6 As New DataSet()
            ds6.Tables.Add(PrintTableWork_BMSP04_I40_18)

            ' Both templates are given all six sources, so each .frx must define every one of
            ' these names. A missing one makes GetDataSource return Nothing, and setting Enabled
            ' then throws.
            report1.RegisterData(ds1)
            report1.GetDataSource("BMSP01_I40_17").Enabled = True

            report1.RegisterData(ds2)
            report1.GetDataSource("BMSSSTAIR_I40_17").Enabled = True

            report1.RegisterData(ds3)
            report1.GetDataSource("BMSMEMO_I40_17").Enabled = True

            report1.RegisterData(ds4)
            report1.GetDataSource("BMSBASE_I40_17").Enabled = True

            report1.RegisterData(ds5)
            report1.GetDataSource("BMSP03_I40_18").Enabled = True

            report1.RegisterData(ds6)
            report1.GetDataSource("BMSP04_I40_18").Enabled = True


            ' Prepare comes after all six sources are enabled, so the chosen form is laid out with
            ' every table it may read.
            report1.Prepare()
            Dim converter As FastReport.Export.Image.ImageExport = New FastReport.Export.Image.ImageExport
            converter.Resolution = 250
            ' The output names follow the same strType test as the template choice, so the image
            ' always matches the form that was loaded.
            If strType.Equals("I40_17") Then 'I40附表17
                report1.Export(converter, SystemPath & "\i80print\renovation_I40_17.png")
                ' The old output is deleted first because Rename fails when the target exists.
                IO.File.Delete(SystemPath & "\i80print\renovation_I40_17.0.png")
                Rename(SystemPath & "\i80print\renovation_I40_17.png", SystemPath & "\i80print\renovation_I40_17.0.png")

            Else  'I40附表18
                report1.Export(converter, SystemPath & "\i80print\renovation_I40_18.png")
                ' The same delete-then-rename step as for 附表17, applied to the 附表18 image.
                IO.File.Delete(SystemPath & "\i80print\renovation_I40_18.0.png")
                Rename(SystemPath & "\i80print\renovation_I40_18.png", SystemPath & "\i80print\renovation_I40_18.0.png")
            End If


            ds1 = Nothing
            report1.Dispose()

            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#Region " BMSP01 application "
    ''' <summary>
    ''' Runs the same column and row builders as PrintWork_C21_1_E1, so the I40 applicant table has
    ''' identical columns and data under the name BMSP01_I40_17.
    ''' </summary>
    Public Function PrintWork_I40_17() As DataTable
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSP01(MyTable)
            SetJOSNDataGrid_BMSP01(MyTable)

            MyTable.TableName = "BMSP01_I40_17"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSP01_I40_17 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
#End Region


#Region " BMSMEMO application "
    'connectionA2  strType = I40
    Public Function PrintWorkBMSMEMO_I40_17() As DataTable
        ' Same data as the C21_1_E1 memo table, renamed BMSMEMO_I40_17. It likewise always has at
        ' least one row.
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSMEMO(MyTable)
            SetJOSNDataGrid_BMSMEMO(MyTable)

            MyTable.TableName = "BMSMEMO_I40_17"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSMEMO_I40_17 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

#End Region

#Region " BMSBASE application "
    ' connectionA3  strType = I40 
    Public Function PrintWorkBMSBASE_I40_17() As DataTable
        ' Builds the I40 base-data table: one row per BMSBASE row for the key, each carrying the
        ' same print date.
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSBASE_I40_17(MyTable)
            SetJOSNDataGrid_BMSBASE_I40_17(MyTable)

            MyTable.TableName = "BMSBASE_I40_17"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSBASE_I40_17 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Fourteen String columns in the order of the Rows.Add array in
    ''' SetJOSNDataGrid_BMSBASE_I40_17, with the print date last.
    ''' </summary>
    Public Sub SetDataGridPrivate_BMSBASE_I40_17(ByRef MyTable As DataTable)
        Dim MyDataColumn As DataColumn

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "INDEX_KEY"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        '使用執照種類1
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "USE_CATEGORY_CODE1"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        ' 執照使用種類_DESC()
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' Holds up to three KIN descriptions joined by two spaces each, within 200 characters.
        MyDataColumn.ColumnName = "USE_CATEGORY_CODE1_DESC"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

        '基地面積_建蔽  BASE_AREA_ARC
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BASE_AREA_ARC"
        MyDataColumn.MaxLength = 30
        MyTable.Columns.Add(MyDataColumn)

        ' 基地面積_騎樓地  BASE_AREA_SHRINK
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BASE_AREA_SHRINK"
        MyDataColumn.MaxLength = 60
        MyTable.Columns.Add(MyDataColumn)

        ' 基地面積_其他 
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BASE_AREA_OTHER"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        ' 基地面積_計
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BASE_AREA_TOTAL"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        ' 建物規模層數幢數棟數
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' FLOOR_ALL receives the composed 地上, 地下, 幢, 棟 and 戶 text rather than any single count.
        MyDataColumn.ColumnName = "FLOOR_ALL"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        ' 工程造價
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "PRICE"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        ' 建物使用分類
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILDING_KIND1_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILDING_KIND2_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BUILDING_KIND3_DESC"
        MyDataColumn.MaxLength = 100
        MyTable.Columns.Add(MyDataColumn)

        ' 公眾使用建築物
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' PUBLIC_CODE receives the label 供公眾使用 or 非供公眾使用, not the raw flag.
        MyDataColumn.ColumnName = "PUBLIC_CODE"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        'FNOW_DATE
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "FNOW_DATE"
        MyDataColumn.MaxLength = 30
        MyTable.Columns.Add(MyDataColumn)

    End Sub
    ''' <summary>
    ''' Reads BMSBASE for the key and, for each row, resolves three KIN and three STU codes with
    ''' SUB_SEQ1 'I40'. It composes the floor line and the public-use label, then adds one row per
    ''' BMSBASE row with the shared print date.
    ''' </summary>
    Public Sub SetJOSNDataGrid_BMSBASE_I40_17(ByRef MyTable As DataTable)
        Dim dataBMSBASE As DataSet = New DataSet
        Dim sBMSBASE_sql As String = "SELECT A.*  from BMSBASE A  WHERE A.INDEX_KEY=? "


        ' connectionA3 is opened only in this method.
        connectionA3.Open()

        Dim sqlDA0_1_1 As New OleDbDataAdapter(sBMSBASE_sql, connectionA3)
        sqlDA0_1_1.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)

        sqlDA0_1_1.Fill(dataBMSBASE)
        sqlDA0_1_1.Dispose()

        ' The date is read once, so every row of this table carries the same FNOW_DATE.
        Dim date1 As DateTime = DateTime.Now
        ' The year is shown in the Minguo calendar, which is the Gregorian year minus 1911. A run
        ' on 5 March 2019 gives "中  華  民  國  108 年 03 月 05 日".
        Dim S_FNOW_DATE As String = "中  華  民  國  " & (date1.Year - 1911) & " 年 " & date1.Month.ToString().PadLeft(2, "0") & " 月 " & date1.Day.ToString().PadLeft(2, "0") & " 日"

        ' Unlike GetBMSBASE, nothing is merged here: several BMSBASE rows for the key give several
        ' table rows.
        For Each row As System.Data.DataRow In dataBMSBASE.Tables(0).Rows

            Dim S_USE_CATEGORY_CODE1 As String = ""
            Dim S_USE_CATEGORY_CODE2 As String = ""
            Dim S_USE_CATEGORY_CODE3 As String = ""
            Dim S_BUILDING_KIND1 As String = ""
            Dim S_BUILDING_KIND2 As String = ""
            Dim S_BUILDING_KIND3 As String = ""

            ' An empty code skips the lookup and contributes "". These I40 lookups filter BLDCODE
            ' by SUB_SEQ1='I40'.
            If row.Item("USE_CATEGORY_CODE1").ToString().Equals("") Then
                S_USE_CATEGORY_CODE1 = ""
            Else
                S_USE_CATEGORY_CODE1 = GetBLDCODE_DESC(" CODE_TYPE='KIN' AND SUB_SEQ1='I40' AND CODE_SEQ='" & row.Item("USE_CATEGORY_CODE1").ToString() & "'")
            End If
            If row.Item("USE_CATEGORY_CODE2").ToString().Equals("") Then
                S_USE_CATEGORY_CODE2 = ""
            Else
                S_USE_CATEGORY_CODE2 = GetBLDCODE_DESC(" CODE_TYPE='KIN' AND SUB_SEQ1='I40' AND CODE_SEQ='" & row.Item("USE_CATEGORY_CODE2").ToString() & "'")
            End If
            If row.Item("USE_CATEGORY_CODE3").ToString().Equals("") Then
                S_USE_CATEGORY_CODE3 = ""
            Else
                S_USE_CATEGORY_CODE3 = GetBLDCODE_DESC(" CODE_TYPE='KIN' AND SUB_SEQ1='I40' AND CODE_SEQ='" & row.Item("USE_CATEGORY_CODE3").ToString() & "'")
            End If
            ' Building kinds are looked up as STU codes, while the use categories above are KIN
            ' codes. Both are filtered by SUB_SEQ1 'I40'.
            If row.Item("BUILDING_KIND1").ToString().Equals("") Then
                S_BUILDING_KIND1 = ""
            Else
                S_BUILDING_KIND1 = GetBLDCODE_DESC(" CODE_TYPE='STU' AND SUB_SEQ1='I40' AND CODE_SEQ='" & row.Item("BUILDING_KIND1").ToString() & "'")
            End If
            If row.Item("BUILDING_KIND2").ToString().Equals("") Then
                S_BUILDING_KIND2 = ""
            Else
                S_BUILDING_KIND2 = GetBLDCODE_DESC(" CODE_TYPE='STU' AND SUB_SEQ1='I40' AND CODE_SEQ='" & row.Item("BUILDING_KIND2").ToString() & "'")
            End If
            If row.Item("BUILDING_KIND3").ToString().Equals("") Then
                S_BUILDING_KIND3 = ""
            Else
                S_BUILDING_KIND3 = GetBLDCODE_DESC(" CODE_TYPE='STU' AND SUB_SEQ1='I40' AND CODE_SEQ='" & row.Item("BUILDING_KIND3").ToString() & "'")
            End If

            fsetBMSBASE_I40_17_Data.FINDEX_KEY = row.Item("INDEX_KEY").ToString()
            ' The raw first code is kept next to the joined description text. If only "D1" is
            ' found, the joined text is "D1" followed by four spaces.
            fsetBMSBASE_I40_17_Data.FUSE_CATEGORY_CODE1 = row.Item("USE_CATEGORY_CODE1").ToString()
            ' The three descriptions are always joined with two spaces, so empty codes leave
            ' trailing or doubled spaces.
            fsetBMSBASE_I40_17_Data.FUSE_CATEGORY_CODE1_DESC = S_USE_CATEGORY_CODE1 & "  " & S_USE_CATEGORY_CODE2 & "  " & S_USE_CATEGORY_CODE3
            ' The four area values are copied as text, with no rounding or number formatting.
            fsetBMSBASE_I40_17_Data.FBASE_AREA_ARC = row.Item("BASE_AREA_ARC").ToString()
            fsetBMSBASE_I40_17_Data.FBASE_AREA_SHRINK = row.Item("BASE_AREA_SHRINK").ToString()
            fsetBMSBASE_I40_17_Data.FBASE_AREA_OTHER = row.Item("BASE_AREA_OTHER").ToString()
            fsetBMSBASE_I40_17_Data.FBASE_AREA_TOTAL = row.Item("BASE_AREA_TOTAL").ToString()

            ' Codes 5, 1, 1, 2 and 20 give "地上 5 層 地下 1 層 1 幢 2 棟 20 戶". Null counts show as
            ' nothing between the words.
            fsetBMSBASE_I40_17_Data.FFLOOR_ALL = "地上 " & row.Item("UP_FLOOR_NO").ToString() & " 層 地下 " & row.Item("DN_FLOOR_NO").ToString() & " 層 " & row.Item("CHWANG_NO").ToString() & " 幢 " & row.Item("BUILDING_NO").ToString() & " 棟 " & row.Item("TOT_HOUSE_NO").ToString() & " 戶"
            ' PRICE is copied as text, and no number formatting is applied to it.
            fsetBMSBASE_I40_17_Data.FPRICE = row.Item("PRICE").ToString()
            ' KIND1_DESC carries all three kinds joined by three spaces, while KIND2_DESC and
            ' KIND3_DESC each carry one.
            fsetBMSBASE_I40_17_Data.FBUILDING_KIND1_DESC = S_BUILDING_KIND1 & "   " & S_BUILDING_KIND2 & "   " & S_BUILDING_KIND3
            fsetBMSBASE_I40_17_Data.FBUILDING_KIND2_DESC = S_BUILDING_KIND2
            fsetBMSBASE_I40_17_Data.FBUILDING_KIND3_DESC = S_BUILDING_KIND3

            ' Only the exact value "Y" counts as public use. Lower-case "y", an empty value and
            ' null all give 非供公眾使用.
            If row.Item("PUBLIC_CODE").ToString().Equals("Y") Then
                fsetBMSBASE_I40_17_Data.PUBLIC_CODE = "供公眾使用"
            Else
                fsetBMSBASE_I40_17_Data.PUBLIC_CODE = "非供公眾使用"
            End If
            ' Values follow the column order of SetDataGridPrivate_BMSBASE_I40_17, with
            ' S_FNOW_DATE last.
            MyTable.Rows.Add(New Object() {fsetBMSBASE_I40_17_Data.FINDEX_KEY, fsetBMSBASE_I40_17_Data.FUSE_CATEGORY_CODE1, fsetBMSBASE_I40_17_Data.FUSE_CATEGORY_CODE1_DESC,
                                           fsetBMSBASE_I40_17_Data.FBASE_AREA_ARC, fsetBMSBASE_I40_17_Data.FBASE_AREA_SHRINK, fsetBMSBASE_I40_17_Data.FBASE_AREA_OTHER,
                                           fsetBMSBASE_I40_17_Data.FBASE_AREA_TOTAL, fsetBMSBASE_I40_17_Data.FFLOOR_ALL, fsetBMSBASE_I40_17_Data.FPRICE, fsetBMSBASE_I40_17_Data.FBUILDING_KIND1_DESC,
                                           fsetBMSBASE_I40_17_Data.FBUILDING_KIND2_DESC, fsetBMSBASE_I40_17_Data.FBUILDING_KIND3_DESC, fsetBMSBASE_I40_17_Data.PUBLIC_CODE, S_FNOW_DATE})
        Next

        connectionA3.Close()
    End Sub
#End Region


#Region " BMSSSTAIR_I40_17 application "
    'connectionA4
    Public Function PrintWorkBMSSSTAIR_I40_17() As DataTable
        ' Builds the I40 floor table: one row per BMSSTAIR row, plus a total row when any floor
        ' exists.
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSSSTAIR_I40_17(MyTable)
            SetJOSNDataGrid_BMSSSTAIR_I40_17(MyTable)

            MyTable.TableName = "BMSSSTAIR_I40_17"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSSSTAIR_I40_17 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
    Public Sub SetDataGridPrivate_BMSSSTAIR_I40_17(ByRef MyTable As DataTable)
        ' Eleven String columns. The area, height, old and tear values arrive as rounded numbers
        ' converted to text, and the total row puts "總計" in the story-code column.
        Dim MyDataColumn As DataColumn

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "INDEX_KEY"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_CODE"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        ' EXECL 0.00
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' Floor areas are stored as text, so the table itself does no arithmetic, and the builder
        ' sums the totals while it adds rows.
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_AREA"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        ' EXECL 
        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_HEIGHT"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_CODE_OLD"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_ARCE_OLD"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_HEIGHT_OLD"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_CODE_TEAR"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_AREA_TEAR"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BMSSTAIR_STORY_HEIGHT_TEAR"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        ' Up to three "code:description" lines joined by CRLF must fit in 200 characters.
        MyDataColumn.ColumnName = "BMSSTAIR_USAGE_CODE1_DESC"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

    End Sub
    ''' <summary>
    ''' Reads every BMSSTAIR row for the key and looks up its three story codes in STC. It rounds
    ''' the six area and height measures to two places while summing them, builds a three-line usage
    ''' text, and adds one row per floor. A final 總計 row follows.
    ''' </summary>
    Public Sub SetJOSNDataGrid_BMSSSTAIR_I40_17(ByRef MyTable As DataTable)
        Dim dataBMSSSTAIR_I40_17 As DataSet = New DataSet
        Dim sBMSSSTAIR_I40_17_sql As String = "SELECT A.*  from BMSSTAIR A  WHERE A.INDEX_KEY=? order by person_seq"

        ' This is the first of three builders that share connectionA4, and it must close the
        ' connection before PrintWorkBMSP03_I40_18 runs.
        connectionA4.Open()

        Dim sqlDA As New OleDbDataAdapter(sBMSSSTAIR_I40_17_sql, connectionA4)
        sqlDA.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)

        sqlDA.Fill(dataBMSSSTAIR_I40_17)
        sqlDA.Dispose()

        ' These totals sum the already rounded per-floor values, so they can differ from rounding
        ' the true sum. For example, 10.004 and 10.004 give 10.00 + 10.00 = 20.00, not 20.01.
        Dim STotalAreaI As Double = 0D
        ' Two floors with areas 1.5 and 2.25 give an area total of 3.75, which the total row shows
        ' as "3.75".
        Dim STotalHeightI As Double = 0D
        Dim STotalAreaOldI As Double = 0D
        Dim STotalHeightOldI As Double = 0D
        Dim STotalAreaTearI As Double = 0D
        Dim STotalHeightTearI As Double = 0D

        For Each row As System.Data.DataRow In dataBMSSSTAIR_I40_17.Tables(0).Rows
            Dim S_STORY_CODE As String = ""
            Dim S_STORY_CODE_OLD As String = ""
            Dim S_STORY_CODE_TEAR As String = ""

            Dim S_USAGE_CODE1_DESC As String = ""
            Dim S_USAGE_CODE2_DESC As String = ""
            Dim S_USAGE_CODE3_DESC As String = ""
            ' All three story-code lookups skip empty codes, so Substring(0, 1) never sees an
            ' empty string.
            If row.Item("STORY_CODE").ToString().Equals("") Then
                S_STORY_CODE = ""
            Else
                S_STORY_CODE = GetBLDCODE_DESC(" CODE_TYPE='STC' AND CODE_SEQ='" & row.Item("STORY_CODE").ToString().Substring(0, 1) & "' AND SUB_SEQ = '" & row.Item("STORY_CODE").ToString().Remove(0, 1) & "'")
            End If
            If row.Item("STORY_CODE_OLD").ToString().Equals("") Then
                S_STORY_CODE_OLD = ""
            Else
                S_STORY_CODE_OLD = GetBLDCODE_DESC(" CODE_TYPE='STC' AND CODE_SEQ='" & row.Item("STORY_CODE_OLD").ToString().Substring(0, 1) & "' AND SUB_SEQ = '" & row.Item("STORY_CODE_OLD").ToString().Remove(0, 1) & "'")
            End If
            If row.Item("STORY_CODE_TEAR").ToString().Equals("") Then
                S_STORY_CODE_TEAR = ""
            Else
                S_STORY_CODE_TEAR = GetBLDCODE_DESC(" CODE_TYPE='STC' AND CODE_SEQ='" & row.Item("STORY_CODE_TEAR").ToString().Substring(0, 1) & "' AND SUB_SEQ = '" & row.Item("STORY_CODE_TEAR").ToString().Remove(0, 1) & "'")
            End If

            fsetBMSSTAIR_I40_Data.FBMSSTAIR_INDEX_KEY = row.Item("INDEX_KEY").ToString()
            fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_CODE = S_STORY_CODE
            ' A null area is shown as "0.00" and adds nothing to the total. The same rule applies
            ' to each of the six measures below.
            If IsDBNull(row.Item("STORY_AREA")) Then
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_AREA = "0.00"
                STotalAreaI = STotalAreaI + 0D
            Else
                ' Math.Round with two digits rounds a midpoint to the even neighbour, so 0.125
                ' becomes 0.12, not 0.13. The rounded value, not the raw one, is added to the
                ' running total.
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_AREA = Math.Round(row.Item("STORY_AREA"), 2)
                STotalAreaI = STotalAreaI + Math.Round(row.Item("STORY_AREA"), 2)
            End If

            ' Height follows the same rule as area: a null gives "0.00" and adds nothing to its
            ' total.
            If IsDBNull(row.Item("STORY_HEIGHT")) Then
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_HEIGHT = "0.00"
                STotalHeightI = STotalHeightI + 0D
            Else
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_HEIGHT = Math.Round(row.Item("STORY_HEIGHT"), 2)
                STotalHeightI = STotalHeightI + Math.Round(row.Item("STORY_HEIGHT"), 2)

            End If

            ' Each non-empty usage description is printed as "code:description". A code whose
            ' description is empty is left out even if the code is set.
            If Not row.Item("USAGE_CODE1_DESC").ToString().Equals("") Then
                ' An empty USAGE_CODE1_T with the description "d1" gives ":d1". The _T value
                ' itself is never looked up.
                S_USAGE_CODE1_DESC = row.Item("USAGE_CODE1_T").ToString() & ":" & row.Item("USAGE_CODE1_DESC").ToString()
            End If
            If Not row.Item("USAGE_CODE2_DESC").ToString().Equals("") Then
                S_USAGE_CODE2_DESC = row.Item("USAGE_CODE2_T").ToString() & ":" & row.Item("USAGE_CODE2_DESC").ToString()
            End If
            If Not row.Item("USAGE_CODE3_DESC").ToString().Equals("") Then
                S_USAGE_CODE3_DESC = row.Item("USAGE_CODE3_T").ToString() & ":" & row.Item("USAGE_CODE3_DESC").ToString()
            End If

            ' The three lines are always joined with CRLF, so missing usages leave blank lines.
            ' Two usages give "T1:d1", "T2:d2" and an empty third line.
            fsetBMSSTAIR_I40_Data.FBMSSTAIR_USAGE_CODE1_DESC = S_USAGE_CODE1_DESC & vbCrLf & S_USAGE_CODE2_DESC & vbCrLf & S_USAGE_CODE3_DESC
            fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_CODE_OLD = S_STORY_CODE_OLD
            ' The old floor values follow the same null and rounding rules and feed their own two
            ' totals.
            If IsDBNull(row.Item("STORY_AREA_OLD")) Then
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_ARCE_OLD = "0.00"
                STotalAreaOldI = STotalAreaOldI + 0D
            Else
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_ARCE_OLD = Math.Round(row.Item("STORY_AREA_OLD"), 2)
                STotalAreaOldI = STotalAreaOldI + Math.Round(row.Item("STORY_AREA_OLD"), 2)

            End If
            If IsDBNull(row.Item("STORY_HEIGHT_OLD")) Then
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_HEIGHT_OLD = "0.00"
                STotalHeightOldI = STotalHeightOldI + 0D
            Else
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_HEIGHT_OLD = Math.Round(row.Item("STORY_HEIGHT_OLD"), 2)
                STotalHeightOldI = STotalHeightOldI + Math.Round(row.Item("STORY_HEIGHT_OLD"), 2)
            End If
            ' 5) 拆除部分
            fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_CODE_TEAR = S_STORY_CODE_TEAR
            ' Tear area and height work the same way. A floor with every measure null still gets a
            ' row, with "0.00" in each measure.
            If IsDBNull(row.Item("STORY_AREA_TEAR")) Then
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_AREA_TEAR = "0.00"
                STotalAreaTearI = STotalAreaTearI + 0D
            Else
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_AREA_TEAR = Math.Round(row.Item("STORY_AREA_TEAR"), 2)
                STotalAreaTearI = STotalAreaTearI + Math.Round(row.Item("STORY_AREA_TEAR"), 2)

            End If
            If IsDBNull(row.Item("STORY_HEIGHT_TEAR")) Then
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_HEIGHT_TEAR = "0.00"
                STotalHeightTearI = STotalHeightTearI + 0D
            Else
                fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_HEIGHT_TEAR = Math.Round(row.Item("STORY_HEIGHT_TEAR"), 2)
                STotalHeightTearI = STotalHeightTearI + Math.Round(row.Item("STORY_HEIGHT_TEAR"), 2)
            End If


            ' The order is area, height, old code, old area, old height, tear code, tear area,
            ' tear height, then usage. This matches the columns in
            ' SetDataGridPrivate_BMSSSTAIR_I40_17.
            MyTable.Rows.Add(New Object() {fsetBMSSTAIR_I40_Data.FBMSSTAIR_INDEX_KEY, fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_CODE, fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_AREA, fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_HEIGHT, fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_CODE_OLD, fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_ARCE_OLD, fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_HEIGHT_OLD, fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_CODE_TEAR, fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_AREA_TEAR, fsetBMSSTAIR_I40_Data.FBMSSTAIR_STORY_HEIGHT_TEAR, fsetBMSSTAIR_I40_Data.FBMSSTAIR_USAGE_CODE1_DESC})

        Next

        If dataBMSSSTAIR_I40_17.Tables(0).Rows.Count >= 1 Then

            ' The total row is added only when at least one floor row exists, so an empty case
            ' gets no "總計" line. It takes INDEX_KEY from the last floor row and leaves the three
            ' code columns blank. Totals are formatted with the invariant culture so they always
            ' show two decimals with a "." separator. Per-floor values are not padded, so 3.5
            ' shows as "3.5", while a null shows as "0.00".
            MyTable.Rows.Add(New Object() {fsetBMSSTAIR_I40_Data.FBMSSTAIR_INDEX_KEY, "總計", String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00}", STotalAreaI), String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00}", STotalHeightI), "", String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00}", STotalAreaOldI), String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00}", STotalHeightOldI), "", String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00}", STotalAreaTearI), String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.00}", STotalHeightTearI), ""})
        End If
        connectionA4.Close()

    End Sub
#End Region

#Region "BMSP03_I40_18 "
    ''' <summary>
    ''' Builds the BMSP03 list for 附表18: one row per BMSP03 row, with name and office. The table is
    ''' empty when the case has no BMSP03 rows.
    ''' </summary>
    Public Function PrintWorkBMSP03_I40_18() As DataTable
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSP03_I40_18(MyTable)
            SetJOSNDataGrid_BMSP03_I40_18(MyTable)

            MyTable.TableName = "BMSP03_I40_18"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSP03_I40_18 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Three String columns, with the two name fields limited to 40 characters.
    ''' </summary>
    Public Sub SetDataGridPrivate_BMSP03_I40_18(ByRef MyTable As DataTable)
        Dim MyDataColumn As DataColumn


        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "INDEX_KEY"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "CNAME"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "OFFICE_NAME"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

    End Sub
    Public Sub SetJOSNDataGrid_BMSP03_I40_18(ByRef MyTable As DataTable)
        Dim dataBMSP03_I40_18 As DataSet = New DataSet
        Dim sBMSP03_I40_18_sql As String = "SELECT A.*  from BMSP03 A  WHERE A.INDEX_KEY=? order by person_seq"

        ' connectionA4 is also opened by SetJOSNDataGrid_BMSSSTAIR_I40_17 and
        ' SetJOSNDataGrid_BMSP04_I40_18. Open throws on a connection that is already open, so each
        ' of these must close it before the next one runs. If one fails before its Close, the
        ' following ones fail on Open as well.
        connectionA4.Open()

        Dim sqlDA As New OleDbDataAdapter(sBMSP03_I40_18_sql, connectionA4)
        sqlDA.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)

        sqlDA.Fill(dataBMSP03_I40_18)
        sqlDA.Dispose()

        ' 取出 0 張資料表的所有資料列，並利用迴圈逐列讀出

        For Each row As System.Data.DataRow In dataBMSP03_I40_18.Tables(0).Rows
            fsetBMSP03_I40_18_Data.FINDEX_KEY = row.Item("INDEX_KEY").ToString()
            fsetBMSP03_I40_18_Data.FCNAME = row.Item("CNAME").ToString()
            fsetBMSP03_I40_18_Data.FOFFICE_NAME = row.Item("OFFICE_NAME").ToString()

            MyTable.Rows.Add(New Object() {fsetBMSP03_I40_18_Data.FINDEX_KEY, fsetBMSP03_I40_18_Data.FCNAME, fsetBMSP03_I40_18_Data.FOFFICE_NAME})

        Next
        connectionA4.Close()
    End Sub
#End Region

#Region "BMSP04_I40_18 "
    ''' <summary>
    ''' Builds the BMSP04 list the same way: one row per BMSP04 row, with BOSS and COMPANY_NAME.
    ''' </summary>
    Public Function PrintWorkBMSP04_I40_18() As DataTable
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate_BMSP04_I40_18(MyTable)
            SetJOSNDataGrid_BMSP04_I40_18(MyTable)

            MyTable.TableName = "BMSP04_I40_18"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show("發生 BMSP04_I40_18 錯誤訊息 : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function
    Public Sub SetDataGridPrivate_BMSP04_I40_18(ByRef MyTable As DataTable)
        Dim MyDataColumn As DataColumn

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "INDEX_KEY"
        MyDataColumn.MaxLength = 20
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "BOSS"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "COMPANY_NAME"
        MyDataColumn.MaxLength = 40
        MyTable.Columns.Add(MyDataColumn)

    End Sub
    ''' <summary>
    ''' Reads BMSP04 for the key in person_seq order and adds one row per record, or none when there
    ''' are no records.
    ''' </summary>
    Public Sub SetJOSNDataGrid_BMSP04_I40_18(ByRef MyTable As DataTable)
        Dim dataBMSP04_I40_18 As DataSet = New DataSet
        Dim sBMSP04_I40_18_sql As String = "SELECT A.*  from BMSP04 A  WHERE A.INDEX_KEY=? order by person_seq"

        ' Opens connectionA4 only after the BMSP03 builder has closed it. This is the last of the
        ' three methods that use it.
        connectionA4.Open()

        Dim sqlDA As New OleDbDataAdapter(sBMSP04_I40_18_sql, connectionA4)
        sqlDA.SelectCommand.Parameters.AddWithValue("@INDEX_KEY", strIndex_key.Trim)

        sqlDA.Fill(dataBMSP04_I40_18)
        sqlDA.Dispose()

        ' 取出 0 張資料表的所有資料列，並利用迴圈逐列讀出
        For Each row As System.Data.DataRow In dataBMSP04_I40_18.Tables(0).Rows
            fsetBMSP04_I40_18_Data.FINDEX_KEY = row.Item("INDEX_KEY").ToString()
            fsetBMSP04_I40_18_Data.FBOSS = row.Item("BOSS").ToString()
            fsetBMSP04_I40_18_Data.FCOMPANY_NAME = row.Item("COMPANY_NAME").ToString()
            MyTable.Rows.Add(New Object() {fsetBMSP04_I40_18_Data.FINDEX_KEY, fsetBMSP04_I40_18_Data.FBOSS, fsetBMSP04_I40_18_Data.FCOMPANY_NAME})
        Next
        connectionA4.Close()
    End Sub
#End Region

#Region "20181228 A4 行政院使用 "
    ''' <summary>
    ''' Fills the Excel self-check template with the case key. If the template is missing, nothing
    ''' is written and no message is shown.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Uses no database. The only case data it writes is strIndex_key from the command line,
        ' merged into the template's placeholders on every sheet and saved as a new .xls under
        ' i80pdf.
        Try
            ' The check uses "FSRP" while the other paths use "fsrp". Windows matches file names
            ' without regard to case, so both name the same folder.
            If File.Exists(SystemPath & "\FSRP\臺中市開放空間預審自主查核表.xls") Then
                ' The template is opened for reading only. HSSFWorkbook reads the binary .xls
                ' format, so the template must be stored in that format.
                Dim file As New FileStream(SystemPath & "\FSRP\臺中市開放空間預審自主查核表.xls", FileMode.Open, FileAccess.Read)
                Dim hssfworkbook As New HSSFWorkbook(file)

                ' The row always exists because SetJOSNDataGrid adds exactly one.
                PrintTableWork = PrintWork(1)
                ' drData is the one row of CLSWORK_T. Its column names decide which #FLD_...#
                ' placeholders are filled.
                Dim drData = PrintTableWork.Rows(0)

                ' Placeholders are replaced on every sheet of the workbook.
                For i = 0 To hssfworkbook.NumberOfSheets - 1
                    MergeSheetData(hssfworkbook.GetSheetAt(i), drData)
                Next

                ' 寫入檔案
                Dim SaveFilePathPDF As String = SystemPath & "\i80pdf"
                If Not System.IO.Directory.Exists(SaveFilePathPDF) Then
                    My.Computer.FileSystem.CreateDirectory(SaveFilePathPDF)
                End If
                ' The output name does not depend on TYPE or the key.
                Dim fs As New FileStream(SystemPath & "\i80pdf\NewExcel_i80.xls", FileMode.Create)
                ' The FileStream above overwrites NewExcel_i80.xls.
                hssfworkbook.Write(fs)
                hssfworkbook = Nothing
                ' The output stream is closed after Write, so the finished file is complete on
                ' disk before the message appears.
                fs.Close()

                ' The template was opened read-only and is never changed; only the copy is
                ' written.
                file.Close()

                ' The MsgBox waits for the user's OK before the form closes.
                MsgBox("執行完成!")
                Me.Close()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces "#FLD_&lt;column&gt;#" in string cells with that column's value, so "#FLD_g#"
    ''' becomes "V".
    ''' </summary>
    Private Sub MergeSheetData(ByRef sheet As HSSFSheet, ByVal drData As DataRow)
        ' Walks every defined row and cell of the sheet. For each cell it tests the placeholders
        ' of all columns in column order until one matches.
        For j = sheet.FirstRowNum To sheet.LastRowNum
            Dim rowData = sheet.GetRow(j)
            If Not IsNothing(rowData) Then
                ' NPOI's LastCellNum is one past the last cell. The extra index returns Nothing
                ' and is skipped by the check below.
                For i = rowData.FirstCellNum To rowData.LastCellNum
                    ' The column loop sits inside the cell loop, so each cell is tested for
                    ' #FLD_index_key#, then #FLD_申請基地#, then #FLD_g#.
                    For Each col As DataColumn In drData.Table.Columns
                        Try
                            Dim sFieldCellValue As String = String.Format("#FLD_{0}#", col.ColumnName)

                            If Not IsNothing(rowData.GetCell(i)) Then
                                ' StringCellValue throws on numeric and formula cells. The empty
                                ' Catch skips those cells without changing them.
                                Dim CellValue = rowData.GetCell(i).StringCellValue
                                If CellValue.Contains(sFieldCellValue) Then
                                    Dim sOri As String = rowData.GetCell(i).StringCellValue
                                    ' Only the placeholder text is replaced and the rest of the
                                    ' cell is kept, so "Key: #FLD_index_key#" with key "K1"
                                    ' becomes "Key: K1". SetCellValue writes the result back as a
                                    ' string cell.
                                    rowData.GetCell(i).SetCellValue(sOri.Replace(sFieldCellValue, drData(col.ColumnName)))

                                    ' Exit For leaves only the column loop, so at most one
                                    ' placeholder is replaced per cell. In "#FLD_index_key#
                                    ' #FLD_g#" only the first is replaced.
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
    ''' Builds the one-row CLSWORK_T table for the Excel path. On failure it shows the message and
    ''' returns Nothing, and Button4_Click's Rows(0) then throws into its own handler.
    ''' </summary>
    Public Function PrintWork(ByRef sPageNo As Integer) As DataTable
        Try
            Dim MyTable As DataTable = New DataTable
            SetDataGridPrivate(MyTable)
            SetJOSNDataGrid(MyTable, sPageNo)

            MyTable.TableName = "CLSWORK_T"
            Return (MyTable)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' These column names define the placeholders the template may contain: #FLD_index_key#,
    ''' #FLD_申請基地# and #FLD_g#.
    ''' </summary>
    Public Sub SetDataGridPrivate(ByRef MyTable As DataTable)
        ' Three String columns of up to 200 characters. The lower-case "index_key" matters,
        ' because the placeholder text is built from the exact column name.
        Dim MyDataColumn As DataColumn

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "index_key"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "申請基地"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)

        MyDataColumn = New DataColumn()
        MyDataColumn.DataType = System.Type.GetType("System.String")
        MyDataColumn.ColumnName = "g"
        MyDataColumn.MaxLength = 200
        MyTable.Columns.Add(MyDataColumn)
    End Sub
    ''' <summary>
    ''' The row gives 申請基地 an empty value, so #FLD_申請基地# is simply removed from the sheet.
    ''' </summary>
    Public Sub SetJOSNDataGrid(ByRef MyTable As DataTable, ByRef sPageNo As Integer)
        ' The key is written as given on the command line, without trimming.
        MyTable.Rows.Add(New Object() {strIndex_key, "", "V"})
    End Sub
#End Region

    ''' <summary>
    ''' No data is registered, so everything printed comes from the .frx itself.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Renders fsrp\sampleSelfTest_I802.frx straight to i80print\sampleSelfTest_I802.0.png at
        ' 250 dpi. The case key and the other arguments play no part in it.
        SetDBconnection()

        Try
            Dim SaveFilePath As String = SystemPath & "\i80print"
            If Not System.IO.Directory.Exists(SaveFilePath) Then
                My.Computer.FileSystem.CreateDirectory(SaveFilePath)
            End If

            Dim SaveFilePathPDF As String = SystemPath & "\i80pdf"
            If Not System.IO.Directory.Exists(SaveFilePathPDF) Then
                My.Computer.FileSystem.CreateDirectory(SaveFilePathPDF)
            End If


            connectionA0.Close()

            Dim report1 = New FastReport.Report
            report1.Load(SystemPath & "\fsrp\sampleSelfTest_I802.frx")


            ' Prepare works only with the data sources and values the template defines on its own.
            report1.Prepare()
            Dim converter As FastReport.Export.Image.ImageExport = New FastReport.Export.Image.ImageExport
            converter.Resolution = 250

            report1.Export(converter, SystemPath & "\i80print\sampleSelfTest_I802.png")

            IO.File.Delete(SystemPath & "\i80print\sampleSelfTest_I802.0.png")
            ' The same delete-then-rename step as the other forms. A failure here goes to the
            ' Catch below, and the form stays open.
            Rename(SystemPath & "\i80print\sampleSelfTest_I802.png", SystemPath & "\i80print\sampleSelfTest_I802.0.png")

            report1.Dispose()
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Class
