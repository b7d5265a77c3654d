' Builds report workbooks with the C1Excel library and chart pictures with C1Chart, keeping one
' book, one chart and one series in shared fields. A caller creates the book with YeniExcel,
' clears it and adds a named sheet, sets station, channel and unit details through the setters,
' then lays out a block with one of the Template methods at a chosen start row and fills it with
' the Veriyaz methods. Every layout and write step targets the last sheet in the book. Charts are
' rendered to PNG in memory and placed on the sheet as a picture, and Kaydet finally writes the
' book as .xlsx or .xls.
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports C1.C1Excel
Imports C1.Win.C1Chart

''' <summary>
''' All members are Shared, so a process holds one workbook, one chart and one series in progress at
''' a time, and every caller shares the same channel and station settings.
''' </summary>
Public Class XLS
    ''' <summary>
    ''' Stays Nothing until YeniExcel runs, so any sheet, style or save method called before that
    ''' fails with a NullReferenceException.
    ''' </summary>
    Private Shared XlsBook As C1XLBook
    ''' <summary>
    ''' Created by YeniChart. GrafikSeriSil and GrafikOlustur both work on its first chart group,
    ''' ChartGroups(0).
    ''' </summary>
    Private Shared XlsChart As C1Chart
    ''' <summary>
    ''' GrafikYukle fills this series and GrafikOlustur styles it. GrafikSeriSil replaces it with a
    ''' series added to the chart itself, so that call must come after YeniChart and before the data
    ''' is loaded.
    ''' </summary>
    Private Shared XlsSeries As ChartDataSeries
    ''' <summary>
    ''' Channel names, one per column starting at sheet column 3. Every data template loops over
    ''' this array with For Each, so it must be set before any of them runs, or the loop throws on
    ''' Nothing.
    ''' </summary>
    Private Shared _kanalismi() As String
    ''' <summary>
    ''' Units in the same column order as the channel names. The data templates loop over it too, so
    ''' it also has to be set before they are called.
    ''' </summary>
    Private Shared _kanalbirim() As String
    Private Shared _kanaldeger() As String
    ''' <summary>
    ''' Read only by Kaydet: 1 (the starting value) saves OpenXml .xlsx, 0 saves .xls, and any other
    ''' value saves nothing.
    ''' </summary>
    Private Shared _ExcelTur As SByte = 1
    Private Shared _DosyaYolu As String = ""
    ''' <summary>
    ''' File name without extension. Kaydet appends ".xlsx" or ".xls" to it.
    ''' </summary>
    Private Shared _Dosyaismi As String = ""
    ''' <summary>
    ''' Target folder for Kaydet, which adds the backslash itself, so the value should not end with
    ''' one.
    ''' </summary>
    Private Shared _KayitYolu As String = ""

    Private Shared SaatlikVeriler As String = "Daily Data"
    Private Shared AylikVeriler As String = "Monthly Data"
    Private Shared YillikVeriler As String = "Annual Data"

    ''' <summary>
    ''' Public Shared, so callers can read these labels or replace them for the whole process.
    ''' </summary>
    Public Shared SaatlikGrafik As String = "Daily Chart"
    Public Shared AylikGrafik As String = "Monthly Average Chart"
    Public Shared YillikGrafik As String = "Annual Average Chart"

    ''' <summary>
    ''' Label texts the templates write into cells. Changing one affects every block laid out after
    ''' the change, but not blocks already written.
    ''' </summary>
    Private Shared excel_yil As String = "Year"
    Private Shared excel_ay As String = "Month"
    Private Shared excel_tarih As String = "Date"
    Private Shared excel_saat As String = "Time"
    Private Shared excel_toplam As String = "Total"
    Private Shared excel_max As String = "Max Value" 'Max Degeri
    Private Shared excel_min As String = "Min Value" 'Min Degeri
    ''' <summary>
    ''' Row labels placed in column 1 of rows satir+2 and satir+3 of each block. The matching values
    ''' go in the merged cells from column 3.
    ''' </summary>
    Private Shared excel_istasyon As String = "Station Name/Number: "
    Private Shared excel_kurulum As String = "Setup Date/Time: "
    Private Shared excel_cihazseri As String = "Serial Device: "
    Private Shared excel_maxort As String = "Max Average"
    Private Shared excel_minort As String = "Min Average"

    ''' <summary>
    ''' Station details, copied into cells only when a template runs. The setters must therefore be
    ''' called before the template, and later changes leave blocks already written untouched.
    ''' </summary>
    Private Shared _istisim As String = ""
    Private Shared _istkod As String = ""
    Private Shared _kurulumtarih As String = ""
    Private Shared _cihazserial As String = ""

    ''' <summary>
    ''' Drops any earlier book without saving it and starts an empty one. The author metadata is set
    ''' to a fixed string.
    ''' </summary>
    Public Shared Sub YeniExcel()
        XlsBook = New C1.C1Excel.C1XLBook
        XlsBook.Author = "Rendadex Elektronik"
    End Sub

    ''' <summary>
    ''' Creates a new chart with default settings. GrafikSeriSil and GrafikOlustur rely on its first
    ''' chart group being present.
    ''' </summary>
    Public Shared Sub YeniChart()
        XlsChart = New C1Chart
    End Sub

    ''' <summary>
    ''' Creates a series that is not attached to XlsChart. GrafikSeriSil later replaces XlsSeries
    ''' with one that belongs to the chart.
    ''' </summary>
    Public Shared Sub YeniSeries()
        XlsSeries = New ChartDataSeries
    End Sub

    ''' <summary>
    ''' Empties the book, then removes the sheet at index 0 by name. Sheetisim must follow before
    ''' any layout or write, because those all index Sheets(Count - 1).
    ''' </summary>
    Public Shared Sub SheetTemizle()
        XlsBook.Clear()

        XlsBook.Sheets.Remove(XlsBook.Sheets(0).Name)
    End Sub

    ''' <summary>
    ''' Appends a sheet and names the newest one. That sheet becomes the target of SayfaOzellikleri,
    ''' every template and every Veriyaz call until another sheet is added.
    ''' </summary>
    Public Shared Sub Sheetisim(ByVal isim As String)
        'Sheetismleri sonsuza kadar ekleyeceki
        XlsBook.Sheets.Add()
        XlsBook.Sheets(XlsBook.Sheets.Count - 1).Name = isim
    End Sub

    ''' <summary>
    ''' Only the values 1 and 0 lead to a saved file in Kaydet.
    ''' </summary>
    Public Shared Sub ExcelTuru(ByVal Excel As SByte)
        _ExcelTur = Excel
    End Sub

    Public Shared Sub Dosyaismi(ByVal Dosya As String)
        _Dosyaismi = Dosya
    End Sub

    Public Shared Sub DosyaKlasoru(ByVal yol As String)
        _DosyaYolu = yol
    End Sub

    ''' <summary>
    ''' Kaydet builds the path as folder, backslash, file name, extension: folder F with name N and
    ''' type 1 gives F\N.xlsx.
    ''' </summary>
    Public Shared Sub KayitKlasoru(ByVal yol As String)
        _KayitYolu = yol
    End Sub

    ''' <summary>
    ''' The station name and code set here are joined as "name - code" in the value cell of row
    ''' satir+2 of each block.
    ''' </summary>
    Public Shared Sub istisim(ByVal Deger As String)
        _istisim = Deger
    End Sub

    Public Shared Sub istkod(ByVal Deger As String)
        _istkod = Deger
    End Sub

    ''' <summary>
    ''' Written as text, unchanged, into the value cell of row satir+3.
    ''' </summary>
    Public Shared Sub kurulumtarih(ByVal Deger As String)
        _kurulumtarih = Deger
    End Sub

    Public Shared Sub cihazserial(ByVal Deger As String)
        _cihazserial = Deger
    End Sub

    ''' <summary>
    ''' The array is kept by reference, so later changes to the caller's array show up in templates
    ''' that run afterwards. Its length decides how many channel columns get a header.
    ''' </summary>
    Public Shared Sub kanalismi(ByVal Deger As String())
        _kanalismi = Deger
    End Sub

    ''' <summary>
    ''' Returns the same array reference that kanalismi stored, or Nothing if kanalismi was never
    ''' called.
    ''' </summary>
    Public Shared Function kanalverileri() As String()
        Return _kanalismi
    End Function

    ''' <summary>
    ''' Each unit lands under the channel name with the same index, so the two arrays must keep the
    ''' same order.
    ''' </summary>
    Public Shared Sub kanalbirim(ByVal Deger As String())
        _kanalbirim = Deger
    End Sub

    Public Shared Sub kanaldeger(ByVal Deger As String())
        _kanaldeger = Deger
    End Sub


    ''' <summary>
    ''' Applies print setup and fixed column widths to the last sheet only: 85% scaling, A4
    ''' landscape, small top and bottom margins and no side margins. Call it after each Sheetisim
    ''' whose sheet needs this layout.
    ''' </summary>
    Public Shared Sub SayfaOzellikleri()
        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        With sheet
            .PrintSettings.ScalingFactor = 85 'Olcekleme %85
            .PrintSettings.MarginTop = 0.4 'Ust kenar 0.4
            .PrintSettings.MarginBottom = 0.4 'Alt kenar 0.4
            .PrintSettings.MarginLeft = 0 'Sol kenar 0
            .PrintSettings.MarginRight = 0 'Sag kenar 0
            .PrintSettings.MarginFooter = 0 'Altbilgi alani 0 (Sayfa Numaralandirma)
            .PrintSettings.MarginHeader = 0.5 'Ustbilgi alani 0.5
            .PrintSettings.PaperKind = System.Drawing.Printing.PaperKind.A4 'KagitBoyutu A4
            .PrintSettings.Landscape = True 'Yatay baski secilirse True'dur.

            ' Column widths are given in pixels and converted to twips. Columns 3 to 12 are the
            ' ten channel columns that the templates' styled ranges span; column 13 is a narrow
            ' spacer.
            .Columns(0).Width = C1XLBook.PixelsToTwips(51) '1.Kolon
            .Columns(1).Width = C1XLBook.PixelsToTwips(76) '2.Kolon : Tarih
            .Columns(2).Width = C1XLBook.PixelsToTwips(76) '3.Kolon : Saat
            .Columns(3).Width = C1XLBook.PixelsToTwips(92) '4.Kolon
            .Columns(4).Width = C1XLBook.PixelsToTwips(92) '5.Kolon
            .Columns(5).Width = C1XLBook.PixelsToTwips(92) '6.Kolon
            .Columns(6).Width = C1XLBook.PixelsToTwips(92) '7.Kolon
            .Columns(7).Width = C1XLBook.PixelsToTwips(92) '8.Kolon
            .Columns(8).Width = C1XLBook.PixelsToTwips(92) '9.Kolon
            .Columns(9).Width = C1XLBook.PixelsToTwips(92) '10.Kolon
            .Columns(10).Width = C1XLBook.PixelsToTwips(92) '11.Kolon
            .Columns(11).Width = C1XLBook.PixelsToTwips(92) '12.Kolon
            .Columns(12).Width = C1XLBook.PixelsToTwips(92) '13.Kolon
            .Columns(13).Width = C1XLBook.PixelsToTwips(14) '14.Kolon
            .Columns(14).Width = C1XLBook.PixelsToTwips(64) '15.Kolon
        End With

    End Sub

    ''' <summary>
    ''' Lays out one daily block starting at row satir.
    ''' </summary>
    Public Shared Sub TemplateGun(ByVal satir As Long)
        ' The logo is loaded from resources on every call and wrapped in a picture shape of 276 by
        ' 85 pixels, converted to twips.
        Dim im As System.Drawing.Image = My.Resources.Resource1.akimlogo

        Dim cs As C1.C1Excel.XLPictureShape = New C1.C1Excel.XLPictureShape(im, 0, 0, C1XLBook.PixelsToTwips(276), C1XLBook.PixelsToTwips(85))

        ' Three styles are built fresh on each call. The first is white text on blue at alpha 64
        ' of 255 for header rows, the next is bordered black text for body cells, and the last is
        ' a translucent amber background for the min and max rows.
        Dim XlsStyleBSarilanDivKayit As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayit
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.White
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(64, 0, 145, 234)
        End With

        Dim XlsStyleBSarilanDivKayitSekil As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayitSekil
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin

        End With

        Dim XlsStyleBSarilanDiv As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDiv
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(64, 255, 192, 0)
        End With


        ' Writes into the last sheet. The logo goes into a merged area of 5 rows by 3 columns at
        ' row satir+1, column 10, that is rows +1 to +5 and columns 10 to 12.
        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        sheet.MergedCells.Add(satir + 1, 10, 5, 3)
        sheet(satir + 1, 10).Value = cs
        ' Range names end in satir, so blocks at different start rows in one book get distinct
        ' names; the G_ prefix keeps them apart from other templates' ranges at the same row. With
        ' satir = 0, G_Urange0 covers rows 7–8, columns 1–12.
        XlsBook.NamedRanges.Add(("G_Urange" & satir), sheet, satir + 7, 1, 2, 12)
        Dim G_Urange As New C1.C1Excel.XLCellRange(XlsBook, "G_Urange" & satir)
        G_Urange.Style = XlsStyleBSarilanDivKayit

        ' Body area of 34 rows, satir+9 through satir+42, filled row by row with SaatlikVeriyaz.
        ' With satir = 0 the data rows are 9 to 42.
        XlsBook.NamedRanges.Add(("G_Uarange" & satir), sheet, satir + 9, 1, 34, 12)
        Dim G_Uarange As New C1.C1Excel.XLCellRange(XlsBook, "G_Uarange" & satir)
        G_Uarange.Style = XlsStyleBSarilanDivKayitSekil

        ' Second header for the summary: channel names on row +44 and units on row +45. It covers
        ' columns 3–12 only, and row +43 is left as a gap.
        XlsBook.NamedRanges.Add(("G_Arange" & satir), sheet, satir + 44, 3, 2, 10)
        Dim G_Arange As New C1.C1Excel.XLCellRange(XlsBook, "G_Arange" & satir)
        G_Arange.Style = XlsStyleBSarilanDivKayit

        ' Rows +46 to +49 first get the plain body style. The two ranges that follow then restyle
        ' rows +47 and +49 amber; doing these steps in the reverse order would lose the amber.
        XlsBook.NamedRanges.Add(("G_Aarange" & satir), sheet, (satir + 46), 1, 4, 12)
        Dim G_Aarange As New C1.C1Excel.XLCellRange(XlsBook, "G_Aarange" & satir)
        G_Aarange.Style = XlsStyleBSarilanDivKayitSekil

        XlsBook.NamedRanges.Add(("G_Mrange" & satir), sheet, (satir + 47), 1, 1, 12)
        Dim G_Mrange As New C1.C1Excel.XLCellRange(XlsBook, "G_Mrange" & satir)
        G_Mrange.Style = XlsStyleBSarilanDiv

        XlsBook.NamedRanges.Add(("G_Marange" & satir), sheet, (satir + 49), 1, 1, 12)
        Dim G_Marange As New C1.C1Excel.XLCellRange(XlsBook, "G_Marange" & satir)
        G_Marange.Style = XlsStyleBSarilanDiv

        ' Merges columns 1–2 of each summary row so its label spans the Date and Time columns.
        sheet.MergedCells.Add(satir + 46, 1, 1, 2)
        sheet.MergedCells.Add(satir + 47, 1, 1, 2)
        sheet.MergedCells.Add(satir + 48, 1, 1, 2)
        sheet.MergedCells.Add(satir + 49, 1, 1, 2)

        ' In each info row the label is merged over columns 1–2 and the value over columns 3–5.
        ' Row +4 is merged the same way but gets no text here.
        sheet.MergedCells.Add(satir + 2, 1, 1, 2)
        sheet.MergedCells.Add(satir + 2, 3, 1, 3)
        sheet.MergedCells.Add(satir + 3, 1, 1, 2)
        sheet.MergedCells.Add(satir + 3, 3, 1, 3)
        sheet.MergedCells.Add(satir + 4, 1, 1, 2)
        sheet.MergedCells.Add(satir + 4, 3, 1, 3)

        ' Sets a 17-pixel height on every row from 0 to satir+49, including rows of earlier
        ' blocks. With satir = 50 that is rows 0 to 99.
        For i As Integer = 0 To satir + 49
            sheet.Rows(i).Height = C1XLBook.PixelsToTwips(17)
        Next
        sheet(satir + 7, 1).Value = excel_tarih
        sheet(satir + 7, 2).Value = excel_saat

        ' Each Time row sits above its value row. MinMaxVeriyaz(satir+46, mins, times) fills rows
        ' +46 and +47, and MinMaxVeriyaz(satir+48, maxes, times) fills rows +48 and +49.
        sheet(satir + 46, 1).Value = excel_saat
        sheet(satir + 47, 1).Value = excel_min
        sheet(satir + 48, 1).Value = excel_saat
        sheet(satir + 49, 1).Value = excel_max

        ' Writes the channel names into rows +7 and +44 from column 3 on: with three names they
        ' land in columns 3, 4 and 5. Names past the tenth fall beyond column 12, outside the
        ' styled ranges.
        Dim kanal As SByte = 0
        For Each kanaldizisi As String In _kanalismi
            sheet(satir + 7, kanal + 3).Value = kanaldizisi
            sheet(satir + 44, kanal + 3).Value = kanaldizisi

            kanal = kanal + 1
        Next

        ' Units must come in the same order as kanalismi names. A shorter array leaves the
        ' trailing channels without a unit row.
        Dim bir As SByte = 0
        For Each kanalbir As String In _kanalbirim
            sheet(satir + 8, bir + 3).Value = kanalbir
            sheet(satir + 45, bir + 3).Value = kanalbir
            bir = bir + 1
        Next

        ' Writes the row labels for station and setup. Their values go in the merged cells from
        ' column 3, as shown just below.
        sheet(satir + 2, 1).Value = excel_istasyon
        sheet(satir + 3, 1).Value = excel_kurulum

        sheet(satir + 2, 3).Value = _istisim & " - " & _istkod
        sheet(satir + 3, 3).Value = _kurulumtarih

    End Sub

    ''' <summary>
    ''' Same frame as TemplateGun, with different rows.
    ''' </summary>
    Public Shared Sub TemplateAy(ByVal satir As Long)
        ' Repeats the logo and three styles used by TemplateGun. Only the row layout further down
        ' differs.
        Dim im As System.Drawing.Image = My.Resources.Resource1.akimlogo

        Dim cs As C1.C1Excel.XLPictureShape = New C1.C1Excel.XLPictureShape(im, 0, 0, C1XLBook.PixelsToTwips(276), C1XLBook.PixelsToTwips(85))

        Dim XlsStyleBSarilanDivKayit As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayit
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.White
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(64, 0, 145, 234)
        End With

        Dim XlsStyleBSarilanDivKayitSekil As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayitSekil
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin

        End With

        Dim XlsStyleBSarilanDiv As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDiv
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(64, 255, 192, 0)
        End With


        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        sheet.MergedCells.Add(satir + 1, 10, 5, 3)
        sheet(satir + 1, 10).Value = cs
        ' The A_ prefix keeps these range names distinct from TemplateGun's ranges at the same
        ' satir. The header again covers rows +7 and +8 over columns 1–12.
        XlsBook.NamedRanges.Add(("A_Urange" & satir), sheet, satir + 7, 1, 2, 12)
        Dim A_Urange As New C1.C1Excel.XLCellRange(XlsBook, "A_Urange" & satir)
        A_Urange.Style = XlsStyleBSarilanDivKayit

        ' Body area of 31 rows, satir+9 through satir+39. Rows +40 and +41 stay empty before the
        ' summary header.
        XlsBook.NamedRanges.Add(("A_Uarange" & satir), sheet, satir + 9, 1, 31, 12)
        Dim A_Uarange As New C1.C1Excel.XLCellRange(XlsBook, "A_Uarange" & satir)
        A_Uarange.Style = XlsStyleBSarilanDivKayitSekil

        ' The summary header moves up to rows +42 (names) and +43 (units), compared with +44 and
        ' +45 in TemplateGun.
        XlsBook.NamedRanges.Add(("A_Arange" & satir), sheet, satir + 42, 3, 2, 10)
        Dim A_Arange As New C1.C1Excel.XLCellRange(XlsBook, "A_Arange" & satir)
        A_Arange.Style = XlsStyleBSarilanDivKayit

        ' Six summary rows, +44 to +49, take the body style first. Rows +46 (Min Average) and +49
        ' (Max Average) are then restyled amber by the next two ranges, so the order matters.
        XlsBook.NamedRanges.Add(("A_Aarange" & satir), sheet, (satir + 44), 1, 6, 12)
        Dim A_Aarange As New C1.C1Excel.XLCellRange(XlsBook, "A_Aarange" & satir)
        A_Aarange.Style = XlsStyleBSarilanDivKayitSekil

        XlsBook.NamedRanges.Add(("A_Mrange" & satir), sheet, (satir + 46), 1, 1, 12)
        Dim A_Mrange As New C1.C1Excel.XLCellRange(XlsBook, "A_Mrange" & satir)
        A_Mrange.Style = XlsStyleBSarilanDiv

        XlsBook.NamedRanges.Add(("A_Marange" & satir), sheet, (satir + 49), 1, 1, 12)
        Dim A_Marange As New C1.C1Excel.XLCellRange(XlsBook, "A_Marange" & satir)
        A_Marange.Style = XlsStyleBSarilanDiv

        ' Merges all six summary label cells across columns 1–2.
        sheet.MergedCells.Add(satir + 44, 1, 1, 2)
        sheet.MergedCells.Add(satir + 45, 1, 1, 2)
        sheet.MergedCells.Add(satir + 46, 1, 1, 2)
        sheet.MergedCells.Add(satir + 47, 1, 1, 2)
        sheet.MergedCells.Add(satir + 48, 1, 1, 2)
        sheet.MergedCells.Add(satir + 49, 1, 1, 2)

        sheet.MergedCells.Add(satir + 2, 1, 1, 2)
        sheet.MergedCells.Add(satir + 2, 3, 1, 3)
        sheet.MergedCells.Add(satir + 3, 1, 1, 2)
        sheet.MergedCells.Add(satir + 3, 3, 1, 3)
        sheet.MergedCells.Add(satir + 4, 1, 1, 2)
        sheet.MergedCells.Add(satir + 4, 3, 1, 3)

        For i As Integer = 0 To satir + 49
            sheet.Rows(i).Height = C1XLBook.PixelsToTwips(17)
        Next
        sheet(satir + 7, 1).Value = excel_tarih
        sheet(satir + 7, 2).Value = excel_saat

        ' The labels come in two groups of three, Date, Time, value, one for the minimum and one
        ' for the maximum. AylikMinMaxVeriyaz(satir+44, …) fills rows +44 to +46, and a second
        ' call at satir+47 fills rows +47 to +49.
        sheet(satir + 44, 1).Value = excel_tarih
        sheet(satir + 45, 1).Value = excel_saat
        sheet(satir + 46, 1).Value = excel_minort
        sheet(satir + 47, 1).Value = excel_tarih
        sheet(satir + 48, 1).Value = excel_saat
        sheet(satir + 49, 1).Value = excel_maxort

        Dim kanal As SByte = 0
        ' Channel names go into the top header row +7 and the summary header row +42.
        For Each kanaldizisi As String In _kanalismi
            sheet(satir + 7, kanal + 3).Value = kanaldizisi
            sheet(satir + 42, kanal + 3).Value = kanaldizisi

            kanal = kanal + 1
        Next

        Dim bir As SByte = 0
        ' Units go into rows +8 and +43, under the names with the same index.
        For Each kanalbir As String In _kanalbirim
            sheet(satir + 8, bir + 3).Value = kanalbir
            sheet(satir + 43, bir + 3).Value = kanalbir
            bir = bir + 1
        Next

        sheet(satir + 2, 1).Value = excel_istasyon
        sheet(satir + 3, 1).Value = excel_kurulum

        sheet(satir + 2, 3).Value = _istisim & " - " & _istkod
        sheet(satir + 3, 3).Value = _kurulumtarih

    End Sub


    ''' <summary>
    ''' Lays out the same frame for a block whose body rows carry a year and a month: a 12-row body,
    ''' a summary header at rows +23 and +24, and four summary rows from +25 to +28.
    ''' </summary>
    Public Shared Sub TemplateYil(ByVal satir As Long)
        Dim im As System.Drawing.Image = My.Resources.Resource1.akimlogo

        Dim cs As C1.C1Excel.XLPictureShape = New C1.C1Excel.XLPictureShape(im, 0, 0, C1XLBook.PixelsToTwips(276), C1XLBook.PixelsToTwips(85))

        Dim XlsStyleBSarilanDivKayit As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayit
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.White
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(64, 0, 145, 234)
        End With

        Dim XlsStyleBSarilanDivKayitSekil As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayitSekil
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
        End With

        Dim XlsStyleBSarilanDiv As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDiv
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(64, 255, 192, 0)

        End With


        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        sheet.MergedCells.Add(satir + 1, 10, 5, 3)
        sheet(satir + 1, 10).Value = cs
        XlsBook.NamedRanges.Add(("Y_Urange" & satir), sheet, satir + 7, 1, 2, 12)
        Dim Y_Urange As New C1.C1Excel.XLCellRange(XlsBook, "Y_Urange" & satir)
        Y_Urange.Style = XlsStyleBSarilanDivKayit

        ' Body of 12 rows, satir+9 through satir+20, filled with YillikVeriyaz. Rows +21 and +22
        ' are left as a gap.
        XlsBook.NamedRanges.Add(("Y_Uarange" & satir), sheet, satir + 9, 1, 12, 12)
        Dim Y_Uarange As New C1.C1Excel.XLCellRange(XlsBook, "Y_Uarange" & satir)
        Y_Uarange.Style = XlsStyleBSarilanDivKayitSekil

        ' Summary header: channel names on row +23 and units on row +24, over columns 3–12.
        XlsBook.NamedRanges.Add(("Y_Arange" & satir), sheet, satir + 23, 3, 2, 10)
        Dim Y_Arange As New C1.C1Excel.XLCellRange(XlsBook, "Y_Arange" & satir)
        Y_Arange.Style = XlsStyleBSarilanDivKayit

        ' Four summary rows, +25 to +28, take the body style first. Rows +26 and +28 are then
        ' restyled amber by the next two ranges.
        XlsBook.NamedRanges.Add(("Y_Aarange" & satir), sheet, satir + 25, 1, 4, 12)
        Dim Y_Aarange As New C1.C1Excel.XLCellRange(XlsBook, "Y_Aarange" & satir)
        Y_Aarange.Style = XlsStyleBSarilanDivKayitSekil

        XlsBook.NamedRanges.Add(("Y_Mrange" & satir), sheet, satir + 26, 1, 1, 12)
        Dim Y_Mrange As New C1.C1Excel.XLCellRange(XlsBook, "Y_Mrange" & satir)
        Y_Mrange.Style = XlsStyleBSarilanDiv

        XlsBook.NamedRanges.Add(("Y_Marange" & satir), sheet, satir + 28, 1, 1, 12)
        Dim Y_Marange As New C1.C1Excel.XLCellRange(XlsBook, "Y_Marange" & satir)
        Y_Marange.Style = XlsStyleBSarilanDiv

        sheet.MergedCells.Add(satir + 25, 1, 1, 2)
        sheet.MergedCells.Add(satir + 26, 1, 1, 2)
        sheet.MergedCells.Add(satir + 27, 1, 1, 2)
        sheet.MergedCells.Add(satir + 28, 1, 1, 2)

        sheet.MergedCells.Add(satir + 2, 1, 1, 2)
        sheet.MergedCells.Add(satir + 2, 3, 1, 3)
        sheet.MergedCells.Add(satir + 3, 1, 1, 2)
        sheet.MergedCells.Add(satir + 3, 3, 1, 3)
        sheet.MergedCells.Add(satir + 4, 1, 1, 2)
        sheet.MergedCells.Add(satir + 4, 3, 1, 3)

        ' The loop still sets heights up to satir+49, although this layout ends at row +28.
        For i As Integer = 0 To satir + 49
            sheet.Rows(i).Height = C1XLBook.PixelsToTwips(17)
        Next
        ' Year and Month headers replace Date and Time, matching the "yyyy" and "MM" text that
        ' YillikVeriyaz writes into columns 1 and 2.
        sheet(satir + 7, 1).Value = excel_yil
        sheet(satir + 7, 2).Value = excel_ay

        ' YillikMinMaxVeriyaz(satir+25, mins, dates) writes the dates on row +25 and the values on
        ' row +26. A second call at satir+27 fills rows +27 and +28.
        sheet(satir + 25, 1).Value = excel_tarih
        sheet(satir + 26, 1).Value = excel_minort
        sheet(satir + 27, 1).Value = excel_tarih
        sheet(satir + 28, 1).Value = excel_maxort

        Dim kanal As SByte = 0
        For Each kanaldizisi As String In _kanalismi
            sheet(satir + 7, kanal + 3).Value = kanaldizisi
            sheet(satir + 23, kanal + 3).Value = kanaldizisi

            kanal = kanal + 1
        Next

        Dim bir As SByte = 0
        For Each kanalbir As String In _kanalbirim
            sheet(satir + 8, bir + 3).Value = kanalbir
            sheet(satir + 24, bir + 3).Value = kanalbir

            bir = bir + 1
        Next

        sheet(satir + 2, 1).Value = excel_istasyon
        sheet(satir + 3, 1).Value = excel_kurulum

        sheet(satir + 2, 3).Value = _istisim & " - " & _istkod
        sheet(satir + 3, 3).Value = _kurulumtarih

    End Sub

    'Eksik Günlerle Aylık MinMax Değerleri
    Public Shared Sub TemplateAyDisc(ByVal satir As Long)
        ' Produces the same cell layout as TemplateAy. Only the AD_ prefix on the range names
        ' differs, so both templates can run at the same satir in one book without their names
        ' clashing.
        Dim im As System.Drawing.Image = My.Resources.Resource1.akimlogo

        Dim cs As C1.C1Excel.XLPictureShape = New C1.C1Excel.XLPictureShape(im, 0, 0, C1XLBook.PixelsToTwips(276), C1XLBook.PixelsToTwips(85))

        Dim XlsStyleBSarilanDivKayit As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayit
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.White
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(64, 0, 145, 234)
        End With

        Dim XlsStyleBSarilanDivKayitSekil As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayitSekil
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
        End With

        Dim XlsStyleBSarilanDiv As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDiv
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(64, 255, 192, 0)
        End With


        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        sheet.MergedCells.Add(satir + 1, 10, 5, 3)
        sheet(satir + 1, 10).Value = cs
        ' Same header, body (31 rows), summary header (+42/+43) and six-row summary as TemplateAy,
        ' under AD_ names.
        XlsBook.NamedRanges.Add(("AD_Urange" & satir), sheet, satir + 7, 1, 2, 12)
        Dim AD_Urange As New C1.C1Excel.XLCellRange(XlsBook, "AD_Urange" & satir)
        AD_Urange.Style = XlsStyleBSarilanDivKayit

        XlsBook.NamedRanges.Add(("AD_Uarange" & satir), sheet, satir + 9, 1, 31, 12)
        Dim AD_Uarange As New C1.C1Excel.XLCellRange(XlsBook, "AD_Uarange" & satir)
        AD_Uarange.Style = XlsStyleBSarilanDivKayitSekil

        XlsBook.NamedRanges.Add(("AD_Arange" & satir), sheet, satir + 42, 3, 2, 10)
        Dim AD_Arange As New C1.C1Excel.XLCellRange(XlsBook, "AD_Arange" & satir)
        AD_Arange.Style = XlsStyleBSarilanDivKayit

        XlsBook.NamedRanges.Add(("AD_Aarange" & satir), sheet, (satir + 44), 1, 6, 12)
        Dim AD_Aarange As New C1.C1Excel.XLCellRange(XlsBook, "AD_Aarange" & satir)
        AD_Aarange.Style = XlsStyleBSarilanDivKayitSekil

        ' Amber rows +46 and +49 are applied after the six-row body style, as in TemplateAy.
        XlsBook.NamedRanges.Add(("AD_Mrange" & satir), sheet, (satir + 46), 1, 1, 12)
        Dim AD_Mrange As New C1.C1Excel.XLCellRange(XlsBook, "AD_Mrange" & satir)
        AD_Mrange.Style = XlsStyleBSarilanDiv

        XlsBook.NamedRanges.Add(("AD_Marange" & satir), sheet, (satir + 49), 1, 1, 12)
        Dim AD_Marange As New C1.C1Excel.XLCellRange(XlsBook, "AD_Marange" & satir)
        AD_Marange.Style = XlsStyleBSarilanDiv

        sheet.MergedCells.Add(satir + 44, 1, 1, 2)
        sheet.MergedCells.Add(satir + 45, 1, 1, 2)
        sheet.MergedCells.Add(satir + 46, 1, 1, 2)
        sheet.MergedCells.Add(satir + 47, 1, 1, 2)
        sheet.MergedCells.Add(satir + 48, 1, 1, 2)
        sheet.MergedCells.Add(satir + 49, 1, 1, 2)

        sheet.MergedCells.Add(satir + 2, 1, 1, 2)
        sheet.MergedCells.Add(satir + 2, 3, 1, 3)
        sheet.MergedCells.Add(satir + 3, 1, 1, 2)
        sheet.MergedCells.Add(satir + 3, 3, 1, 3)
        sheet.MergedCells.Add(satir + 4, 1, 1, 2)
        sheet.MergedCells.Add(satir + 4, 3, 1, 3)

        For i As Integer = 0 To satir + 49
            sheet.Rows(i).Height = C1XLBook.PixelsToTwips(17)
        Next
        sheet(satir + 7, 1).Value = excel_tarih
        sheet(satir + 7, 2).Value = excel_saat

        sheet(satir + 44, 1).Value = excel_tarih
        sheet(satir + 45, 1).Value = excel_saat
        sheet(satir + 46, 1).Value = excel_minort
        sheet(satir + 47, 1).Value = excel_tarih
        sheet(satir + 48, 1).Value = excel_saat
        sheet(satir + 49, 1).Value = excel_maxort

        Dim kanal As SByte = 0
        For Each kanaldizisi As String In _kanalismi
            sheet(satir + 7, kanal + 3).Value = kanaldizisi
            sheet(satir + 42, kanal + 3).Value = kanaldizisi

            kanal = kanal + 1
        Next

        Dim bir As SByte = 0
        For Each kanalbir As String In _kanalbirim
            sheet(satir + 8, bir + 3).Value = kanalbir
            sheet(satir + 43, bir + 3).Value = kanalbir
            bir = bir + 1
        Next

        sheet(satir + 2, 1).Value = excel_istasyon
        sheet(satir + 3, 1).Value = excel_kurulum

        sheet(satir + 2, 3).Value = _istisim & " - " & _istkod
        sheet(satir + 3, 3).Value = _kurulumtarih

    End Sub

    ''' <summary>
    ''' Follows TemplateYil but widens the summary to six rows, +25 to +30. Row +30 is labelled
    ''' Total and styled amber, and row +29 has an empty label.
    ''' </summary>
    Public Shared Sub TemplateYilDisc(ByVal satir As Long)
        Dim im As System.Drawing.Image = My.Resources.Resource1.akimlogo

        Dim cs As C1.C1Excel.XLPictureShape = New C1.C1Excel.XLPictureShape(im, 0, 0, C1XLBook.PixelsToTwips(276), C1XLBook.PixelsToTwips(85))

        Dim XlsStyleBSarilanDivKayit As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayit
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.White
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(64, 0, 145, 234)
        End With

        Dim XlsStyleBSarilanDivKayitSekil As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayitSekil
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin

        End With

        Dim XlsStyleBSarilanDiv As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDiv
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(64, 255, 192, 0)
        End With


        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        sheet.MergedCells.Add(satir + 1, 10, 5, 3)
        sheet(satir + 1, 10).Value = cs
        XlsBook.NamedRanges.Add(("YD_Urange" & satir), sheet, satir + 7, 1, 2, 12)
        Dim YD_Urange As New C1.C1Excel.XLCellRange(XlsBook, "YD_Urange" & satir)
        YD_Urange.Style = XlsStyleBSarilanDivKayit

        XlsBook.NamedRanges.Add(("YD_Uarange" & satir), sheet, satir + 9, 1, 12, 12)
        Dim YD_Uarange As New C1.C1Excel.XLCellRange(XlsBook, "YD_Uarange" & satir)
        YD_Uarange.Style = XlsStyleBSarilanDivKayitSekil

        XlsBook.NamedRanges.Add(("YD_Arange" & satir), sheet, satir + 23, 3, 2, 10)
        Dim YD_Arange As New C1.C1Excel.XLCellRange(XlsBook, "YD_Arange" & satir)
        YD_Arange.Style = XlsStyleBSarilanDivKayit

        ' Six summary rows, +25 to +30, get the body style before the three amber ranges below
        ' restyle rows +26, +28 and +30.
        XlsBook.NamedRanges.Add(("YD_Aarange" & satir), sheet, satir + 25, 1, 6, 12)
        Dim YD_Aarange As New C1.C1Excel.XLCellRange(XlsBook, "YD_Aarange" & satir)
        YD_Aarange.Style = XlsStyleBSarilanDivKayitSekil

        XlsBook.NamedRanges.Add(("YD_Mrange" & satir), sheet, satir + 26, 1, 1, 12)
        Dim YD_Mrange As New C1.C1Excel.XLCellRange(XlsBook, "YD_Mrange" & satir)
        YD_Mrange.Style = XlsStyleBSarilanDiv

        XlsBook.NamedRanges.Add(("YD_Marange" & satir), sheet, satir + 28, 1, 1, 12)
        Dim YD_Marange As New C1.C1Excel.XLCellRange(XlsBook, "YD_Marange" & satir)
        YD_Marange.Style = XlsStyleBSarilanDiv

        ' A third amber row that TemplateYil lacks, at +30, beside the Total label written further
        ' down.
        XlsBook.NamedRanges.Add(("YD_Mbrange" & satir), sheet, satir + 30, 1, 1, 12)
        Dim YD_Mbrange As New C1.C1Excel.XLCellRange(XlsBook, "YD_Mbrange" & satir)
        YD_Mbrange.Style = XlsStyleBSarilanDiv

        sheet.MergedCells.Add(satir + 25, 1, 1, 2)
        sheet.MergedCells.Add(satir + 26, 1, 1, 2)
        sheet.MergedCells.Add(satir + 27, 1, 1, 2)
        sheet.MergedCells.Add(satir + 28, 1, 1, 2)
        sheet.MergedCells.Add(satir + 29, 1, 1, 2)
        sheet.MergedCells.Add(satir + 30, 1, 1, 2)

        sheet.MergedCells.Add(satir + 2, 1, 1, 2)
        sheet.MergedCells.Add(satir + 2, 3, 1, 3)
        sheet.MergedCells.Add(satir + 3, 1, 1, 2)
        sheet.MergedCells.Add(satir + 3, 3, 1, 3)
        sheet.MergedCells.Add(satir + 4, 1, 1, 2)
        sheet.MergedCells.Add(satir + 4, 3, 1, 3)

        For i As Integer = 0 To satir + 49
            sheet.Rows(i).Height = C1XLBook.PixelsToTwips(17)
        Next
        sheet(satir + 7, 1).Value = excel_yil
        sheet(satir + 7, 2).Value = excel_ay

        sheet(satir + 25, 1).Value = excel_tarih
        sheet(satir + 26, 1).Value = excel_minort
        sheet(satir + 27, 1).Value = excel_tarih
        sheet(satir + 28, 1).Value = excel_maxort
        sheet(satir + 29, 1).Value = ""
        ' Row +30 carries the Total label. YillikMinMaxVeriyaz writes two consecutive rows, so
        ' calling it at satir+29 would fill rows +29 and +30.
        sheet(satir + 30, 1).Value = excel_toplam

        Dim kanal As SByte = 0
        For Each kanaldizisi As String In _kanalismi
            sheet(satir + 7, kanal + 3).Value = kanaldizisi
            sheet(satir + 23, kanal + 3).Value = kanaldizisi

            kanal = kanal + 1
        Next

        Dim bir As SByte = 0
        For Each kanalbir As String In _kanalbirim
            sheet(satir + 8, bir + 3).Value = kanalbir
            sheet(satir + 24, bir + 3).Value = kanalbir

            bir = bir + 1
        Next

        sheet(satir + 2, 1).Value = excel_istasyon
        sheet(satir + 3, 1).Value = excel_kurulum

        sheet(satir + 2, 3).Value = _istisim & " - " & _istkod
        sheet(satir + 3, 3).Value = _kurulumtarih

    End Sub

    ''' <summary>
    ''' Lays out a chart page: the logo, the station rows, and one merged, styled area for the chart
    ''' picture. It does not read the channel arrays, so it works before kanalismi and kanalbirim
    ''' are set.
    ''' </summary>
    Public Shared Sub TemplateGrafik(ByVal satir As Long)
        Dim im As System.Drawing.Image = My.Resources.Resource1.akimlogo

        Dim cs As C1.C1Excel.XLPictureShape = New C1.C1Excel.XLPictureShape(im, 0, 0, C1XLBook.PixelsToTwips(276), C1XLBook.PixelsToTwips(85))

        Dim XlsStyleBSarilanDivKayit As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayit
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.White
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            ' The three-argument FromArgb gives an opaque blue, unlike the alpha-64 fills of the
            ' data templates.
            .BackColor = Color.FromArgb(0, 145, 234)
        End With

        Dim XlsStyleBSarilanDivKayitSekil As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayitSekil
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin

        End With

        Dim XlsStyleBSarilanDiv As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDiv
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(255, 192, 0)
        End With

        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        sheet.MergedCells.Add(satir + 1, 10, 5, 3)
        sheet(satir + 1, 10).Value = cs

        ' The named range and the merge cover the same cells: rows +7 to +40 and columns 1 to 12.
        ' GrafikOlustur with the same satir anchors the picture at their top-left cell (satir+7,
        ' 1).
        XlsBook.NamedRanges.Add(("GP_Urange" & satir), sheet, satir + 7, 1, 34, 12)
        Dim GP_Urange As New C1.C1Excel.XLCellRange(XlsBook, "GP_Urange" & satir)
        GP_Urange.Style = XlsStyleBSarilanDivKayit
        sheet.MergedCells.Add(satir + 7, 1, 34, 12)

        sheet.MergedCells.Add(satir + 2, 1, 1, 2)
        sheet.MergedCells.Add(satir + 2, 3, 1, 3)
        sheet.MergedCells.Add(satir + 3, 1, 1, 2)
        sheet.MergedCells.Add(satir + 3, 3, 1, 3)
        sheet.MergedCells.Add(satir + 4, 1, 1, 2)
        sheet.MergedCells.Add(satir + 4, 3, 1, 3)

        For i As Integer = 0 To satir + 49
            sheet.Rows(i).Height = C1XLBook.PixelsToTwips(17)
        Next

        sheet(satir + 2, 1).Value = excel_istasyon
        sheet(satir + 3, 1).Value = excel_kurulum

        sheet(satir + 2, 3).Value = _istisim & " - " & _istkod
        sheet(satir + 3, 3).Value = _kurulumtarih
    End Sub

    ''' <summary>
    ''' Same layout as TemplateGrafik. Only the YP_ prefix differs, so both can sit at the same
    ''' satir in one book.
    ''' </summary>
    Public Shared Sub TemplateYilGrafik(ByVal satir As Long)
        Dim im As System.Drawing.Image = My.Resources.Resource1.akimlogo

        Dim cs As C1.C1Excel.XLPictureShape = New C1.C1Excel.XLPictureShape(im, 0, 0, C1XLBook.PixelsToTwips(276), C1XLBook.PixelsToTwips(85))

        Dim XlsStyleBSarilanDivKayit As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayit
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.White
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(0, 145, 234)
        End With

        Dim XlsStyleBSarilanDivKayitSekil As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDivKayitSekil
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin

        End With

        Dim XlsStyleBSarilanDiv As XLStyle = New XLStyle(XlsBook)
        With XlsStyleBSarilanDiv
            .Font = New Font("Calibri", 11, FontStyle.Regular)
            .ForeColor = Color.Black
            .AlignHorz = XLAlignHorzEnum.Center
            .AlignVert = XLAlignVertEnum.Center
            .BorderColorBottom = Color.Black
            .BorderColorRight = Color.Black
            .BorderColorLeft = Color.Black
            .BorderColorTop = Color.Black
            .BorderLeft = XLLineStyleEnum.Thin
            .BorderRight = XLLineStyleEnum.Thin
            .BorderBottom = XLLineStyleEnum.Thin
            .BorderTop = XLLineStyleEnum.Thin
            .BackColor = Color.FromArgb(255, 192, 0)
        End With

        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        sheet.MergedCells.Add(satir + 1, 10, 5, 3)
        sheet(satir + 1, 10).Value = cs

        ' Merged picture area: rows +7 to +40, columns 1 to 12, with the top-left cell at
        ' (satir+7, 1) where GrafikOlustur puts the image.
        XlsBook.NamedRanges.Add(("YP_Urange" & satir), sheet, satir + 7, 1, 34, 12)
        Dim YP_Urange As New C1.C1Excel.XLCellRange(XlsBook, "YP_Urange" & satir)
        YP_Urange.Style = XlsStyleBSarilanDivKayit
        sheet.MergedCells.Add(satir + 7, 1, 34, 12)

        sheet.MergedCells.Add(satir + 2, 1, 1, 2)
        sheet.MergedCells.Add(satir + 2, 3, 1, 3)
        sheet.MergedCells.Add(satir + 3, 1, 1, 2)
        sheet.MergedCells.Add(satir + 3, 3, 1, 3)
        sheet.MergedCells.Add(satir + 4, 1, 1, 2)
        sheet.MergedCells.Add(satir + 4, 3, 1, 3)

        For i As Integer = 0 To satir + 49
            sheet.Rows(i).Height = C1XLBook.PixelsToTwips(17)
        Next

        sheet(satir + 2, 1).Value = excel_istasyon
        sheet(satir + 3, 1).Value = excel_kurulum

        sheet(satir + 2, 3).Value = _istisim & " - " & _istkod
        sheet(satir + 3, 3).Value = _kurulumtarih
    End Sub


    ''' <summary>
    ''' Clears every series from the chart's first group, adds one empty series and keeps it in
    ''' XlsSeries. Afterwards the chart plots exactly the data that GrafikYukle loads next; it needs
    ''' YeniChart to have run first.
    ''' </summary>
    Public Shared Sub GrafikSeriSil()
        XlsChart.ChartGroups(0).ChartData.SeriesList.Clear()
        XlsSeries = XlsChart.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
    End Sub

    ''' <summary>
    ''' Copies the two lists into typed arrays and then into the series' X and Y data. The entry at
    ''' index i of each list forms point i.
    ''' </summary>
    Public Shared Sub GrafikYukle(ByVal Chartx As ArrayList, ByVal Charty As ArrayList)
        ' ToArray(GetType(Date)) needs every element to be a boxed Date, and the next line needs
        ' every element to be a boxed Decimal. A Double in Charty, for example, makes the copy
        ' throw instead of converting.
        Dim tarihiM As Date() = Chartx.ToArray(GetType(Date))
        Dim degerim As [Decimal]() = Charty.ToArray(GetType([Decimal]))

        XlsSeries.X.CopyDataIn(tarihiM)
        XlsSeries.Y.CopyDataIn(degerim)
    End Sub


    ''' <summary>
    ''' Styles the chart and its series, renders them to PNG in memory, and places the picture on
    ''' the last sheet at (satir+7, 1). The Kanalismi parameter only labels the Y axis, as
    ''' "&lt;name&gt; Value".
    ''' </summary>
    Public Shared Sub GrafikOlustur(ByVal satir As ULong, ByVal Kanalismi As String, ByVal tur As SByte)
        Dim strm = New IO.MemoryStream()
        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)

        ' Sets an XY plot, so points are placed by their X values (the dates) rather than by
        ' index.
        XlsChart.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot

        Dim kont As C1.C1Excel.XLPictureShape
        Dim bmpm As Image
        ' One bold Arial font is used for the labels of both axes.
        Dim newfont As Font = New Font("Arial", 10, FontStyle.Bold)

        XlsChart.ChartArea.Style.ForeColor = Color.Black 'Region(Alanı) cercevesi renk
        XlsChart.ChartArea.Style.BackColor = Color.White 'Chart(Grafiğin) arka zemini
        XlsChart.ChartArea.AxisX.Font = newfont 'font secimi
        XlsChart.ChartArea.AxisX.Text = "Date" 'etiketi
        XlsChart.ChartArea.AxisX.GridMajor.Visible = True ' cizgilerin gorunmesi icin bu kod kullanılıyor.
        XlsChart.ChartArea.AxisX.GridMajor.Color = Color.LightGray 'Cizgilerin rengi belirleniyor.

        XlsChart.ChartArea.AxisY.Font = newfont 'font secimi
        XlsChart.ChartArea.AxisY.Text = Kanalismi & " Value" 'etiketi
        XlsChart.ChartArea.AxisY.GridMajor.Visible = True ' cizgilerin gorunmesi icin bu kod kullanılıyor.
        XlsChart.ChartArea.AxisY.GridMajor.Color = Color.LightGray 'Cizgilerin rengi belirleniyor.

        ' Tick spacing and origin are computed from the loaded data, and X labels are drawn at 45
        ' degrees.
        XlsChart.ChartArea.AxisX.AutoMajor = True
        XlsChart.ChartArea.AxisX.AutoMinor = True
        XlsChart.ChartArea.AxisX.AutoOrigin = True
        XlsChart.ChartArea.AxisX.AnnotationRotation = 45

        ' tur = 1 picks one X annotation format and every other value picks the second one.
        If tur = 1 Then
            XlsChart.ChartArea.AxisX.AnnoFormat = CType(8, FormatEnum)
        Else
            XlsChart.ChartArea.AxisX.AnnoFormat = CType(21, FormatEnum)
        End If


        ' Line and symbol styling apply to the single series that GrafikSeriSil created.
        XlsSeries.LineStyle.Color = Color.LightBlue 'çizgileri renklendir
        XlsSeries.LineStyle.Pattern = LinePatternEnum.Solid 'cizgileri duz cizer
        XlsSeries.LineStyle.Thickness = 2 ' cizgilerin kalinligi 2 oldu
        XlsSeries.SymbolStyle.Shape = CType(1, SymbolShapeEnum) 'noktalarin sekli
        XlsSeries.SymbolStyle.Color = Color.LightBlue 'noktalarin ici acik mavi oldu
        XlsSeries.SymbolStyle.OutlineColor = Color.Black 'noktalarinda outline rengi siyah oldu
        XlsSeries.SymbolStyle.Size = 5 'noktaların boyutu 5 oldu
        XlsSeries.SymbolStyle.OutlineWidth = 1 'noktaların cerceve kalınlıgı 1 oldu
        ' The legend is hidden; the chart holds one series.
        XlsChart.Legend.Visible = False 'tanımlayıcı kısmını açıp kapatmaya yarıyor. (Sol alttaki)
        XlsChart.ChartArea.Margins.SetMargins(0, 0, 0, 0)  'grafigin etrafındaki boşluklar sifirlaniyor
        ' The 1075 by 612 pixel render size matches the picture shape created below, so the image
        ' is placed at its rendered size.
        XlsChart.Size = New Size(1075, 612)
        XlsChart.ChartArea.PlotArea.BackColor = Color.White

        ' Renders the chart into the memory stream as PNG; nothing is written to disk.
        XlsChart.SaveImage(strm, ImageFormat.Png)
        strm.Position = 0

        ' Image.FromStream reads from the stream's position, rewound above, and needs its stream
        ' kept open for as long as the image is in use. strm is never closed in this method, so the
        ' picture stays readable until the book is saved.
        bmpm = Image.FromStream(strm)

        ' satir is ULong here, while the templates take Long. The same start value must be used
        ' for the picture to land in the merged area that TemplateGrafik or TemplateYilGrafik
        ' prepared.
        kont = New C1.C1Excel.XLPictureShape(bmpm, 0, 0, C1XLBook.PixelsToTwips(1075), C1XLBook.PixelsToTwips(612))
        sheet(satir + 7, 1).Value = kont

    End Sub

    ''' <summary>
    ''' Writes one body row at an absolute row: the date in column 1, the time in column 2, and each
    ''' Dizi element in order from column 3. For a TemplateGun block at satir = 0 the valid rows are
    ''' 9 to 42.
    ''' </summary>
    Public Shared Sub SaatlikVeriyaz(ByVal satir As ULong, ByVal Tarih As Date, ByVal Saat As TimeSpan, ByVal Dizi As ArrayList)
        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        ' The backslash makes "/" a literal character, so the separator does not follow the
        ' current culture.
        sheet(satir, 1).Value = Tarih.ToString("dd\/MM\/yyyy")
        ' A TimeSpan "hh" prints only the hours component: 1 day 2 h 5 min gives "02:05".
        sheet(satir, 2).Value = Saat.ToString("hh\:mm")

        Dim kanal As SByte = 0
        ' Elements are stored as the objects they are, so numbers stay numeric cells while the
        ' date and time are text.
        For Each kanaldizisi In Dizi
            sheet(satir, kanal + 3).Value = kanaldizisi
            kanal = kanal + 1
        Next

    End Sub

    ''' <summary>
    ''' Writes one body row of a year block: the year as four digits, the month as two digits (month
    ''' 3 gives "03"), and the channel values from column 3. Rows +9 to +20 of TemplateYil take
    ''' these rows.
    ''' </summary>
    Public Shared Sub YillikVeriyaz(ByVal satir As ULong, ByVal Tarih As Date, ByVal Dizi As ArrayList)
        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        sheet(satir, 1).Value = Tarih.ToString("yyyy")
        sheet(satir, 2).Value = Tarih.ToString("MM")

        Dim kanal As SByte = 0
        For Each kanaldizisi In Dizi
            sheet(satir, kanal + 3).Value = kanaldizisi
            kanal = kanal + 1
        Next
    End Sub

    ''' <summary>
    ''' Fills a pair of rows from column 3 on: the Saat entries on row satir and the Dizi values on
    ''' row satir+1. Each list fills as many columns as it has entries.
    ''' </summary>
    Public Shared Sub MinMaxVeriyaz(ByVal satir As ULong, ByVal Dizi As ArrayList, ByVal Saat As ArrayList)
        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)
        Dim kanal As SByte = 0
        For Each kanaldizisi In Saat
            sheet(satir, kanal + 3).Value = kanaldizisi
            kanal = kanal + 1
        Next

        Dim kanal2 As SByte = 0
        For Each kanaldizisi In Dizi
            sheet(satir + 1, kanal2 + 3).Value = kanaldizisi
            kanal2 = kanal2 + 1
        Next
    End Sub


    ''' <summary>
    ''' Fills three consecutive rows from column 3 on: dates, then times, then values. This matches
    ''' the Date/Time/Min Average and Date/Time/Max Average groups of TemplateAy and TemplateAyDisc.
    ''' </summary>
    Public Shared Sub AylikMinMaxVeriyaz(ByVal satir As ULong, ByVal Dizi As ArrayList, ByVal Saat As ArrayList, ByVal Tarih As ArrayList)
        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)

        Dim kanal As SByte = 0
        For Each kanaldizisi In Tarih
            sheet(satir, kanal + 3).Value = kanaldizisi
            kanal = kanal + 1
        Next

        Dim kanal1 As SByte = 0
        For Each kanaldizisi In Saat
            sheet(satir + 1, kanal1 + 3).Value = kanaldizisi
            kanal1 = kanal1 + 1
        Next

        Dim kanal2 As SByte = 0
        For Each kanaldizisi In Dizi
            sheet(satir + 2, kanal2 + 3).Value = kanaldizisi
            kanal2 = kanal2 + 1
        Next
    End Sub

    ''' <summary>
    ''' Fills two consecutive rows from column 3 on: dates, then values. This matches the Date/Min
    ''' Average and Date/Max Average pairs of TemplateYil and TemplateYilDisc.
    ''' </summary>
    Public Shared Sub YillikMinMaxVeriyaz(ByVal satir As ULong, ByVal Dizi As ArrayList, ByVal Tarih As ArrayList)
        Dim sheet As XLSheet = XlsBook.Sheets(XlsBook.Sheets.Count - 1)

        Dim kanal As SByte = 0
        For Each kanaldizisi In Tarih
            sheet(satir, kanal + 3).Value = kanaldizisi
            kanal = kanal + 1
        Next

        Dim kanal2 As SByte = 0
        For Each kanaldizisi In Dizi
            sheet(satir + 1, kanal2 + 3).Value = kanaldizisi
            kanal2 = kanal2 + 1
        Next
    End Sub

    ''' <summary>
    ''' Saves the whole book in one step. Every sheet and picture must be complete before it is
    ''' called.
    ''' </summary>
    Public Shared Sub Kaydet()
        Try
            ' A value that matches neither Case writes no file, yet "Excel Saved" is still printed
            ' below.
            Select Case _ExcelTur

                Case 1
                    XlsBook.Save(_KayitYolu & "\" & _Dosyaismi & ".xlsx", FileFormat.OpenXml)
                Case 0
                    XlsBook.Save(_KayitYolu & "\" & _Dosyaismi & ".xls", FileFormat.Default)

            End Select

            Console.WriteLine("Excel Saved") 'Excel Kaydedildi

        Catch ex As Exception
            ' Any failure from Save lands here, and only its message is printed.
            Console.WriteLine(ex.Message)
            ' No file was written, so the process ends with a failure code.
            Environment.ExitCode = 1
        End Try
    End Sub

    ''' <summary>
    ''' Prints one line to the console. Any exception from the write is dropped, so logging cannot
    ''' stop the caller.
    ''' </summary>
    Public Shared Sub Message(ByVal message As String)
        Try
            Console.WriteLine(message)
        Catch ex As Exception
        End Try
    End Sub
End Class
