' Stand-in for FastReport .NET, the report renderer, which no registry here serves. It reads a report's
' .frx file, lays its bands out from the registered tables and draws the prepared pages into one PNG.
' Only the members the forms call are here.
Public Class Report
    Implements IDisposable

    ' FastReport's units: 96 to the inch.
    Private Const Units As Single = 96.0F
    Private Const MmToUnits As Single = Units / 25.4F
    Private ReadOnly sources As New Dictionary(Of String, Data.DataSourceBase)(StringComparer.OrdinalIgnoreCase)
    Private frx As XmlDocument
    Private pages As New List(Of PreparedPage)

    ''' <summary>One laid-out page: its size and the texts placed on it, in report units.</summary>
    Private Class PreparedPage
        Public Width As Single
        Public Height As Single
        Public ReadOnly Texts As New List(Of PlacedText)
    End Class

    Private Class PlacedText
        Public Bounds As RectangleF
        Public Text As String
        Public FontSize As Single
        Public Bold As Boolean
    End Class

    Public Sub Load(ByVal fileName As String)
        frx = New XmlDocument()
        Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
            frx.Load(stream)
        End Using
    End Sub

    ''' <summary>Registers each table of the set under its TableName, disabled until the caller enables it.</summary>
    Public Sub RegisterData(ByVal data As DataSet)
        For Each table As DataTable In data.Tables
            sources(table.TableName) = New Data.DataSourceBase(table)
        Next
    End Sub

    ''' <summary>The source registered under that name, or Nothing.</summary>
    Public Function GetDataSource(ByVal alias1 As String) As Data.DataSourceBase
        Dim source As Data.DataSourceBase = Nothing
        sources.TryGetValue(alias1, source)
        Return source
    End Function

    ''' <summary>
    ''' Prints each ReportPage's bands from top to bottom. A DataBand prints once for each row of its
    ''' enabled DataSource, and not at all otherwise; every other band prints once. A band that does not
    ''' fit below the last one starts a new page.
    ''' </summary>
    Public Sub Prepare()
        pages = New List(Of PreparedPage)
        For Each pageNode As XmlElement In frx.SelectNodes("//ReportPage")
            Dim page = NewPage(pageNode)
            Dim top = Measure(pageNode, "TopMargin", 10) * MmToUnits
            Dim bottom = page.Height - Measure(pageNode, "BottomMargin", 10) * MmToUnits
            Dim left = Measure(pageNode, "LeftMargin", 10) * MmToUnits
            Dim y = top
            For Each band As XmlElement In pageNode.ChildNodes.OfType(Of XmlElement)()
                If Not band.Name.EndsWith("Band") Then Continue For
                Dim rows As New List(Of DataRow)
                Dim bandSource As String = band.GetAttribute("DataSource")
                If band.Name = "DataBand" Then
                    Dim source = GetDataSource(bandSource)
                    If source IsNot Nothing AndAlso source.Enabled Then rows.AddRange(source.Table.Rows.Cast(Of DataRow)())
                Else
                    rows.Add(Nothing)
                End If
                Dim height = Measure(band, "Height", 0)
                For Each row In rows
                    If y + height > bottom AndAlso y > top Then
                        pages.Add(page)
                        page = NewPage(pageNode)
                        y = top
                    End If
                    For Each textNode As XmlElement In band.SelectNodes("TextObject")
                        Dim font = textNode.GetAttribute("Font")
                        page.Texts.Add(New PlacedText With {
                            .Bounds = New RectangleF(left + Measure(textNode, "Left", 0), y + Measure(textNode, "Top", 0), Measure(textNode, "Width", 0), Measure(textNode, "Height", 0)),
                            .Text = Expand(textNode.GetAttribute("Text"), bandSource, row),
                            .FontSize = FontSize(font),
                            .Bold = font.IndexOf("bold", StringComparison.OrdinalIgnoreCase) >= 0})
                    Next
                    y += height
                Next
            Next
            pages.Add(page)
        Next
    End Sub

    ''' <summary>Draws the prepared pages one below the other into one PNG at the export's resolution.</summary>
    Public Sub Export(ByVal export1 As Export.Image.ImageExport, ByVal fileName As String)
        Dim scale As Single = export1.Resolution / Units
        Dim width = CInt(Math.Ceiling(pages.Max(Function(p) p.Width) * scale))
        Dim height = CInt(Math.Ceiling(pages.Sum(Function(p) p.Height) * scale))
        Using image As New Bitmap(width, height), g = Graphics.FromImage(image)
            g.Clear(Color.White)
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            Dim offset As Single = 0
            For Each page In pages
                For Each placed In page.Texts
                    Using font As New Font("WenQuanYi Zen Hei", placed.FontSize * export1.Resolution / 72, If(placed.Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Pixel)
                        Dim box = placed.Bounds
                        g.DrawString(placed.Text, font, Brushes.Black, New RectangleF(box.X * scale, (box.Y + offset) * scale, box.Width * scale, box.Height * scale))
                    End Using
                Next
                offset += page.Height
            Next
            ' GDI+ opens a path natively, so the file is written through a FileStream.
            Using stream As New FileStream(fileName, FileMode.Create)
                image.Save(stream, Imaging.ImageFormat.Png)
            End Using
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pages.Clear()
        sources.Clear()
    End Sub

    Private Shared Function NewPage(ByVal pageNode As XmlElement) As PreparedPage
        Return New PreparedPage With {.Width = Measure(pageNode, "PaperWidth", 210) * MmToUnits, .Height = Measure(pageNode, "PaperHeight", 297) * MmToUnits}
    End Function

    ''' <summary>
    ''' Replaces each [Source.Column] with that column's value: from the band's current row for the
    ''' band's own source, and from the first row of any other enabled source.
    ''' </summary>
    Private Function Expand(ByVal text As String, ByVal bandSource As String, ByVal row As DataRow) As String
        Return Regex.Replace(text, "\[([^\[\].]+)\.([^\[\]]+)\]",
            Function(m)
                Dim source = GetDataSource(m.Groups(1).Value)
                Dim current = row
                If current Is Nothing OrElse Not String.Equals(m.Groups(1).Value, bandSource, StringComparison.OrdinalIgnoreCase) Then
                    current = Nothing
                    If source IsNot Nothing AndAlso source.Enabled AndAlso source.Table.Rows.Count > 0 Then current = source.Table.Rows(0)
                End If
                If current Is Nothing OrElse Not current.Table.Columns.Contains(m.Groups(2).Value) Then Return ""
                Return current(m.Groups(2).Value).ToString()
            End Function)
    End Function

    Private Shared Function Measure(ByVal node As XmlElement, ByVal name As String, ByVal fallback As Single) As Single
        Dim value = node.GetAttribute(name)
        If value = "" Then Return fallback
        Return Single.Parse(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The point size of a font attribute such as "Arial, 12pt, style=Bold"; 10 when it has none.</summary>
    Private Shared Function FontSize(ByVal font As String) As Single
        Dim m = Regex.Match(font, "([0-9.]+)pt")
        If Not m.Success Then Return 10
        Return Single.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
    End Function
End Class

Namespace Data
    ''' <summary>A registered table. It takes part in Prepare only once Enabled is set.</summary>
    Public Class DataSourceBase
        Public Property Enabled As Boolean
        Friend ReadOnly Table As DataTable

        Friend Sub New(ByVal table As DataTable)
            Me.Table = table
        End Sub
    End Class
End Namespace

Namespace Export.Image
    Public Class ImageExport
        ''' <summary>Dots per inch of the written image.</summary>
        Public Property Resolution As Integer = 96
    End Class
End Namespace
