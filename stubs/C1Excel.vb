' Stand-in for ComponentOne's C1.C1Excel, which no registry serves. It holds only the members XLS.vb
' calls: the book is kept in memory and written on Save through NPOI, FileFormat.OpenXml as .xlsx
' and FileFormat.Default as .xls.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports NPOI.HPSF
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.XSSF.UserModel

Namespace C1.C1Excel

    Public Enum FileFormat
        [Default]
        OpenXml
    End Enum

    Public Enum XLAlignHorzEnum
        General
        Center
    End Enum

    Public Enum XLAlignVertEnum
        Bottom
        Center
    End Enum

    ''' <summary>
    ''' Values as NPOI's BorderStyle.
    ''' </summary>
    Public Enum XLLineStyleEnum
        None = 0
        Thin = 1
    End Enum

    Public Class C1XLBook
        Public Property Author As String = ""
        Public ReadOnly Property Sheets As New XLSheetCollection
        Public ReadOnly Property NamedRanges As New XLNamedRangeCollection

        Public Sub New()
            Clear()
        End Sub

        ''' <summary>
        ''' The book holds one empty sheet again and no names.
        ''' </summary>
        Public Sub Clear()
            Sheets.Clear()
            Sheets.Add()
            NamedRanges.Clear()
        End Sub

        ''' <summary>
        ''' 1440 twips an inch at 96 pixels an inch.
        ''' </summary>
        Public Shared Function PixelsToTwips(ByVal pixels As Integer) As Integer
            Return pixels * 15
        End Function

        Public Sub Save(ByVal fileName As String, ByVal format As FileFormat)
            Dim wb As IWorkbook
            If format = FileFormat.OpenXml Then
                Dim xssf As New XSSFWorkbook
                xssf.GetProperties().CoreProperties.Creator = Author
                wb = xssf
            Else
                Dim hssf As New HSSFWorkbook
                hssf.SummaryInformation = PropertySetFactory.CreateSummaryInformation()
                hssf.SummaryInformation.Author = Author
                wb = hssf
            End If

            ' Equal styles share one cell style, keyed by XLStyle.Key.
            Dim styles As New Dictionary(Of String, ICellStyle)
            For Each sheet As XLSheet In Sheets
                sheet.Write(wb, NamedRanges, styles)
            Next
            For Each range As XLNamedRange In NamedRanges
                Dim name As IName = wb.CreateName()
                name.NameName = range.Name
                name.RefersToFormula = range.Address.FormatAsString(range.Sheet.Name, True)
            Next

            Using fs As New FileStream(fileName, FileMode.Create)
                wb.Write(fs)
            End Using
        End Sub
    End Class

    Public Class XLSheetCollection
        Inherits List(Of XLSheet)

        ''' <summary>
        ''' A new sheet at the end.
        ''' </summary>
        Public Overloads Function Add() As XLSheet
            Dim sheet As New XLSheet With {.Name = "Sheet" & (Count + 1)}
            MyBase.Add(sheet)
            Return sheet
        End Function

        Public Overloads Sub Remove(ByVal name As String)
            RemoveAll(Function(s) s.Name = name)
        End Sub
    End Class

    ''' <summary>
    ''' Rows and columns made on first use.
    ''' </summary>
    Public Class XLLineCollection(Of T As New)
        Inherits Dictionary(Of Integer, T)

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As T
            Get
                If Not ContainsKey(index) Then Add(index, New T)
                Return MyBase.Item(index)
            End Get
        End Property
    End Class

    Public Class XLRow
        ''' <summary>
        ''' Twips.
        ''' </summary>
        Public Property Height As Integer
    End Class

    Public Class XLColumn
        ''' <summary>
        ''' Twips.
        ''' </summary>
        Public Property Width As Integer
    End Class

    Public Class XLCell
        ''' <summary>
        ''' Text, a number or an XLPictureShape.
        ''' </summary>
        Public Property Value As Object
    End Class

    Public Class XLMergedCellCollection
        Inherits List(Of CellRangeAddress)

        Public Overloads Sub Add(ByVal row As Integer, ByVal col As Integer, ByVal rowCount As Integer, ByVal colCount As Integer)
            MyBase.Add(New CellRangeAddress(row, row + rowCount - 1, col, col + colCount - 1))
        End Sub
    End Class

    Public Class XLPrintSettings
        Public Property ScalingFactor As Integer = 100
        ''' <summary>
        ''' Inches.
        ''' </summary>
        Public Property MarginTop As Double = 0.75
        Public Property MarginBottom As Double = 0.75
        Public Property MarginLeft As Double = 0.7
        Public Property MarginRight As Double = 0.7
        Public Property MarginHeader As Double = 0.3
        Public Property MarginFooter As Double = 0.3
        Public Property PaperKind As Printing.PaperKind = Printing.PaperKind.A4
        Public Property Landscape As Boolean
    End Class

    Public Class XLSheet
        Public Property Name As String
        Public ReadOnly Property Rows As New XLLineCollection(Of XLRow)
        Public ReadOnly Property Columns As New XLLineCollection(Of XLColumn)
        Public ReadOnly Property MergedCells As New XLMergedCellCollection
        Public ReadOnly Property PrintSettings As New XLPrintSettings
        Private ReadOnly _cells As New Dictionary(Of (Integer, Integer), XLCell)

        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As XLCell
            Get
                If Not _cells.ContainsKey((row, col)) Then _cells.Add((row, col), New XLCell)
                Return _cells((row, col))
            End Get
        End Property

        Friend Sub Write(ByVal wb As IWorkbook, ByVal names As XLNamedRangeCollection, ByVal styles As Dictionary(Of String, ICellStyle))
            Dim sh As ISheet = wb.CreateSheet(Name)
            sh.PrintSetup.Scale = CShort(PrintSettings.ScalingFactor)
            sh.PrintSetup.PaperSize = CShort(PrintSettings.PaperKind)
            sh.PrintSetup.Landscape = PrintSettings.Landscape
            sh.SetMargin(MarginType.TopMargin, PrintSettings.MarginTop)
            sh.SetMargin(MarginType.BottomMargin, PrintSettings.MarginBottom)
            sh.SetMargin(MarginType.LeftMargin, PrintSettings.MarginLeft)
            sh.SetMargin(MarginType.RightMargin, PrintSettings.MarginRight)
            sh.SetMargin(MarginType.HeaderMargin, PrintSettings.MarginHeader)
            sh.SetMargin(MarginType.FooterMargin, PrintSettings.MarginFooter)

            ' Width in 1/256 of a character, 7 pixels a character and 5 pixels of padding.
            For Each col In Columns
                sh.SetColumnWidth(col.Key, Math.Max(0, CInt((col.Value.Width / 15 - 5) * 256 / 7)))
            Next
            For Each row In Rows
                GetRow(sh, row.Key).Height = CShort(row.Value.Height)
            Next
            For Each merge As CellRangeAddress In MergedCells
                sh.AddMergedRegion(merge)
            Next

            ' A named range's style reaches every cell of its block, written or not; a later range
            ' wins where two overlap.
            Dim cellStyles As New Dictionary(Of (Integer, Integer), XLStyle)
            For Each range As XLNamedRange In names
                If range.Sheet IsNot Me OrElse range.Style Is Nothing Then Continue For
                For r As Integer = range.Address.FirstRow To range.Address.LastRow
                    For c As Integer = range.Address.FirstColumn To range.Address.LastColumn
                        cellStyles((r, c)) = range.Style
                    Next
                Next
            Next
            For Each styled In cellStyles
                GetCell(sh, styled.Key).CellStyle = styled.Value.CellStyle(wb, styles)
            Next

            Dim drawing As IDrawing = Nothing
            For Each cell In _cells
                Dim value As Object = cell.Value.Value
                If TypeOf value Is XLPictureShape Then
                    If drawing Is Nothing Then drawing = sh.CreateDrawingPatriarch()
                    DirectCast(value, XLPictureShape).Place(wb, drawing, Me, cell.Key)
                ElseIf TypeOf value Is String Then
                    GetCell(sh, cell.Key).SetCellValue(CStr(value))
                ElseIf value IsNot Nothing Then
                    GetCell(sh, cell.Key).SetCellValue(Convert.ToDouble(value))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Pixels of a column or row as set, else Excel's default.
        ''' </summary>
        Friend Function ColumnPixels(ByVal col As Integer) As Double
            Return If(Columns.ContainsKey(col), Columns(col).Width / 15, 64)
        End Function

        Friend Function RowPixels(ByVal row As Integer) As Double
            Return If(Rows.ContainsKey(row), Rows(row).Height / 15, 20)
        End Function

        Private Shared Function GetRow(ByVal sh As ISheet, ByVal row As Integer) As IRow
            Return If(sh.GetRow(row), sh.CreateRow(row))
        End Function

        Private Shared Function GetCell(ByVal sh As ISheet, ByVal key As (Row As Integer, Col As Integer)) As ICell
            Dim row As IRow = GetRow(sh, key.Row)
            Return If(row.GetCell(key.Col), row.CreateCell(key.Col))
        End Function
    End Class

    Public Class XLNamedRange
        Public Property Name As String
        Public Property Sheet As XLSheet
        Public Property Address As CellRangeAddress
        Public Property Style As XLStyle
    End Class

    Public Class XLNamedRangeCollection
        Inherits List(Of XLNamedRange)

        Public Overloads Sub Add(ByVal name As String, ByVal sheet As XLSheet, ByVal row As Integer, ByVal col As Integer, ByVal rowCount As Integer, ByVal colCount As Integer)
            MyBase.Add(New XLNamedRange With {.Name = name, .Sheet = sheet, .Address = New CellRangeAddress(row, row + rowCount - 1, col, col + colCount - 1)})
        End Sub
    End Class

    ''' <summary>
    ''' The block of a named range; its Style is the range's style.
    ''' </summary>
    Public Class XLCellRange
        Private ReadOnly _range As XLNamedRange

        Public Sub New(ByVal book As C1XLBook, ByVal name As String)
            _range = book.NamedRanges.Find(Function(r) r.Name = name)
        End Sub

        Public Property Style As XLStyle
            Get
                Return _range.Style
            End Get
            Set(ByVal value As XLStyle)
                _range.Style = value
            End Set
        End Property
    End Class

    Public Class XLStyle
        Public Property Font As Font
        Public Property ForeColor As Color = Color.Black
        Public Property BackColor As Color = Color.Empty
        Public Property AlignHorz As XLAlignHorzEnum
        Public Property AlignVert As XLAlignVertEnum
        Public Property BorderLeft As XLLineStyleEnum
        Public Property BorderRight As XLLineStyleEnum
        Public Property BorderTop As XLLineStyleEnum
        Public Property BorderBottom As XLLineStyleEnum
        Public Property BorderColorLeft As Color = Color.Black
        Public Property BorderColorRight As Color = Color.Black
        Public Property BorderColorTop As Color = Color.Black
        Public Property BorderColorBottom As Color = Color.Black

        Public Sub New(ByVal book As C1XLBook)
        End Sub

        ''' <summary>
        ''' The saved cell style of these values, made once per workbook.
        ''' </summary>
        Friend Function CellStyle(ByVal wb As IWorkbook, ByVal styles As Dictionary(Of String, ICellStyle)) As ICellStyle
            Dim key As String = String.Join("|", If(Font Is Nothing, "", Font.Name & Font.SizeInPoints & Font.Style.ToString()), ForeColor.ToArgb(), BackColor.ToArgb(),
                AlignHorz, AlignVert, BorderLeft, BorderRight, BorderTop, BorderBottom,
                BorderColorLeft.ToArgb(), BorderColorRight.ToArgb(), BorderColorTop.ToArgb(), BorderColorBottom.ToArgb())
            If styles.ContainsKey(key) Then Return styles(key)

            Dim cs As ICellStyle = wb.CreateCellStyle()
            Dim f As IFont = wb.CreateFont()
            If Font IsNot Nothing Then
                f.FontName = Font.Name
                f.FontHeightInPoints = Font.SizeInPoints
                f.IsBold = Font.Bold
                f.IsItalic = Font.Italic
            End If
            If AlignHorz = XLAlignHorzEnum.Center Then cs.Alignment = HorizontalAlignment.Center
            If AlignVert = XLAlignVertEnum.Center Then cs.VerticalAlignment = VerticalAlignment.Center
            cs.BorderLeft = CType(BorderLeft, BorderStyle)
            cs.BorderRight = CType(BorderRight, BorderStyle)
            cs.BorderTop = CType(BorderTop, BorderStyle)
            cs.BorderBottom = CType(BorderBottom, BorderStyle)

            ' Colours keep their RGB; a cell colour has no alpha.
            If TypeOf wb Is XSSFWorkbook Then
                DirectCast(f, XSSFFont).SetColor(Rgb(ForeColor))
                Dim xcs As XSSFCellStyle = DirectCast(cs, XSSFCellStyle)
                If Not BackColor.IsEmpty Then
                    xcs.SetFillForegroundColor(Rgb(BackColor))
                    xcs.FillPattern = FillPattern.SolidForeground
                End If
                xcs.SetLeftBorderColor(Rgb(BorderColorLeft))
                xcs.SetRightBorderColor(Rgb(BorderColorRight))
                xcs.SetTopBorderColor(Rgb(BorderColorTop))
                xcs.SetBottomBorderColor(Rgb(BorderColorBottom))
            Else
                ' .xls keeps a palette: the nearest colour of it is taken.
                Dim palette As HSSFPalette = DirectCast(wb, HSSFWorkbook).GetCustomPalette()
                Dim nearest = Function(c As Color) palette.FindSimilarColor(c.R, c.G, c.B).Indexed
                f.Color = nearest(ForeColor)
                If Not BackColor.IsEmpty Then
                    cs.FillForegroundColor = nearest(BackColor)
                    cs.FillPattern = FillPattern.SolidForeground
                End If
                cs.LeftBorderColor = nearest(BorderColorLeft)
                cs.RightBorderColor = nearest(BorderColorRight)
                cs.TopBorderColor = nearest(BorderColorTop)
                cs.BottomBorderColor = nearest(BorderColorBottom)
            End If
            cs.SetFont(f)
            styles.Add(key, cs)
            Return cs
        End Function

        Private Shared Function Rgb(ByVal c As Color) As XSSFColor
            Return New XSSFColor(New Byte() {c.R, c.G, c.B})
        End Function
    End Class

    ''' <summary>
    ''' An image placed at the top left of its cell, width and height in twips.
    ''' </summary>
    Public Class XLPictureShape
        Public ReadOnly Property Image As Image
        Public ReadOnly Property Width As Integer
        Public ReadOnly Property Height As Integer

        ''' <summary>
        ''' x and y are dropped, so Place always puts the picture's corner at the top left of its
        ''' cell, while in C1Excel they offset the picture from that corner.
        ''' </summary>
        Public Sub New(ByVal image As Image, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
            Me.Image = image
            Me.Width = width
            Me.Height = height
        End Sub

        Friend Sub Place(ByVal wb As IWorkbook, ByVal drawing As IDrawing, ByVal sheet As XLSheet, ByVal cell As (Row As Integer, Col As Integer))
            Dim png As New MemoryStream
            Image.Save(png, ImageFormat.Png)
            ' The far corner lies past every whole column and row the picture covers, at the rest as
            ' an offset: EMU in .xlsx, 1/1024 of the column and 1/256 of the row in .xls.
            Dim xlsx As Boolean = TypeOf wb Is XSSFWorkbook
            Dim across = Reach(cell.Col, Width / 15, AddressOf sheet.ColumnPixels)
            Dim down = Reach(cell.Row, Height / 15, AddressOf sheet.RowPixels)
            Dim anchor As IClientAnchor = wb.GetCreationHelper().CreateClientAnchor()
            anchor.Row1 = cell.Row
            anchor.Col1 = cell.Col
            anchor.Col2 = across.Index
            anchor.Row2 = down.Index
            anchor.Dx2 = CInt(If(xlsx, across.Offset * 9525, across.Offset / sheet.ColumnPixels(across.Index) * 1024))
            anchor.Dy2 = CInt(If(xlsx, down.Offset * 9525, down.Offset / sheet.RowPixels(down.Index) * 256))
            drawing.CreatePicture(anchor, wb.AddPicture(png.ToArray(), PictureType.PNG))
        End Sub

        Private Shared Function Reach(ByVal index As Integer, ByVal pixels As Double, ByVal size As Func(Of Integer, Double)) As (Index As Integer, Offset As Double)
            While pixels >= size(index)
                pixels -= size(index)
                index += 1
            End While
            Return (index, pixels)
        End Function
    End Class

End Namespace
