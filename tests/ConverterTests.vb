Imports System.Diagnostics
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.XSSF.UserModel
Imports Xunit

''' <summary>
''' Each run is the built XlsConsole.exe under mono in its own process, as a user starts it, since
''' all XLS state is Shared. The saved workbook is read back with NPOI.
''' </summary>
Public Class ConverterTests
    ''' <summary>
    ''' Each test instance gets a fresh random folder under the temp path, because xUnit builds a
    ''' new class instance per test. The trailing slash is there because file names are appended by
    ''' plain concatenation, both here and inside the program that receives this folder as its save
    ''' path.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "/"

    Public Sub New()
        Directory.CreateDirectory(_folder)
    End Sub

    ''' <summary>
    ''' Holds the exit code of the most recent Run. It is Shared because Run is Shared, so a test
    ''' must read it straight after its own Run call.
    ''' </summary>
    Private Shared ExitCode As Integer

    Private Shared Function Run(ParamArray args As String()) As String
        ' Every argument is wrapped in double quotes so a temp path with spaces stays one
        ' argument, e.g. Run("a b", "1") starts mono with "…/XlsConsole.exe" "a b" "1".
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XlsConsole.exe") & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        ' Sets MONO_IOMAP to all, so Mono resolves file paths without regard to case or slash
        ' direction.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(start)
            ' The output is read to the end before WaitForExit. Waiting first could leave the
            ' child blocked on a full stdout pipe while this process waits for it to exit.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ExitCode = p.ExitCode
            Return output
        End Using
    End Function

    ''' <summary>
    ''' Walks up from the test binary folder, one parent at a time, until it finds a folder holding
    ''' example.txt, and returns that file's path.
    ''' </summary>
    Private Shared Function Example() As String
        Dim folder As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(folder.FullName, "example.txt"))
            folder = folder.Parent
        Loop
        Return Path.Combine(folder.FullName, "example.txt")
    End Function

    ''' <summary>
    ''' Reads a cell by its Excel address, e.g. "B10". A missing row or cell yields "". Numbers are
    ''' formatted with the invariant culture, so 1.5 reads "1.5" on any machine locale.
    ''' </summary>
    Private Shared Function Text(ByVal sheet As ISheet, ByVal address As String) As String
        Dim ref As New CellReference(address)
        Dim cell As ICell = sheet.GetRow(ref.Row)?.GetCell(ref.Col)
        If cell Is Nothing Then Return ""
        If cell.CellType = CellType.Numeric Then Return cell.NumericCellValue.ToString(CultureInfo.InvariantCulture)
        Return cell.StringCellValue
    End Function

    ''' <summary>
    ''' The cells of a row from column B on, joined by spaces, empty cells left out.
    ''' </summary>
    Private Shared Function Row(ByVal sheet As ISheet, ByVal number As Integer) As String
        ' Column indexes 1 to 12 are B to M, and the row number is the 1-based Excel row, so
        ' Row(daily, 10) reads B10:M10. Blank cells are dropped, so a missing value shortens the
        ' string rather than leaving a double space.
        Return String.Join(" ", Enumerable.Range(1, 12).Select(Function(c) Text(sheet, CellReference.ConvertNumToColString(c) & number)).Where(Function(t) t <> ""))
    End Function

    Private Shared Function SheetNames(ByVal book As IWorkbook) As String()
        ' Returns sheet names in workbook order, so the asserts below check the order of the
        ' sheets as well as which ones exist.
        Return Enumerable.Range(0, book.NumberOfSheets).Select(Function(i) book.GetSheetName(i)).ToArray()
    End Function

    ''' <summary>
    ''' The charts of a sheet: its pictures of the chart's size, as (first row, first column).
    ''' </summary>
    Private Shared Function Charts(ByVal sheet As ISheet) As String()
        ' XSSF and HSSF expose their drawings through different types, so the pictures are
        ' collected per format.
        Dim pictures As IEnumerable(Of IPicture)
        If TypeOf sheet Is XSSFSheet Then
            pictures = DirectCast(sheet.CreateDrawingPatriarch(), XSSFDrawing).GetShapes().OfType(Of IPicture)
        Else
            pictures = DirectCast(sheet.CreateDrawingPatriarch(), HSSFPatriarch).Children.OfType(Of IPicture)
        End If
        ' Only pictures 1075 pixels wide count as charts. Anchor row and column are 0-based, so
        ' "7,1" is a picture whose top-left corner is cell B8.
        Return pictures.Where(Function(p) Image.FromStream(New MemoryStream(p.PictureData.Data)).Width = 1075).
            Select(Function(p) p.ClientAnchor.Row1 & "," & p.ClientAnchor.Col1).ToArray()
    End Function

    ''' <summary>
    ''' The full sheet list in order, produced when the discharge flag and both chart flags are on.
    ''' </summary>
    Private Shared ReadOnly AllSheets As String() = {"Daily Data", "Monthly Data", "Monthly Discharge", "Annual Data", "Annual Discharge", "Monthly Average Chart", "Annual Average Chart"}

    <Fact>
    Public Sub NoArgumentsPrintsTheUsage()
        ' Output is split on LF only, and empty lines are removed before counting the seven usage
        ' lines.
        Dim lines As String() = Run().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(7, lines.Length)
        Assert.Equal("Data File Full Path", lines(0))
        Assert.Equal("Annual Average Chart On->1 Off->0", lines(6))
    End Sub

    <Fact>
    Public Sub FiveArgumentsAreWrongInput()
        ' Only five of the seven arguments are passed, and the save folder must stay empty.
        Assert.Contains("Error Message : Wrong input data", Run(Example(), "1", _folder, "00:42", "1"))
        Assert.Empty(Directory.GetFiles(_folder))
    End Sub

    <Fact>
    Public Sub ExampleToXlsxHoldsEveryTableAndChart()
        ' Arguments are: data file, "1" for .xlsx, save folder, "00:42", then the discharge,
        ' monthly chart and annual chart flags. The output file takes the data file's name with
        ' the new extension.
        Assert.Contains("Excel Saved", Run(Example(), "1", _folder, "00:42", "1", "1", "1"))
        Using book As IWorkbook = WorkbookFactory.Create(_folder & "example.xlsx")
            Assert.Equal(AllSheets, SheetNames(book))

            ' Readings per day, the 00:30 reading in the day before, shown with its own stamp; then
            ' that day's min and max rows with their times.
            Dim daily As ISheet = book.GetSheet("Daily Data")
            Assert.Equal("Station Name/Number:  River Station - ST01", Row(daily, 3))
            Assert.Equal("Date Time Flow Level", Row(daily, 8))
            ' Day blocks are 50 rows apart, starting at rows 10 and 60. The first block shows the
            ' 00:30 reading of 01/04 at row 12.
            Assert.Equal("31/03/2024 10:00 1.5 20.25", Row(daily, 10))
            Assert.Equal("31/03/2024 11:00 2.5 21.75", Row(daily, 11))
            Assert.Equal("01/04/2024 00:30 2 21", Row(daily, 12))
            ' Row 47 gives the time of each minimum. On the second day, flow is lowest (4) at
            ' 10:00 and level is lowest (22.5) at 11:00.
            Assert.Equal("Time 10:00 10:00", Row(daily, 47))
            Assert.Equal("Min Value 1.5 20.25", Row(daily, 48))
            Assert.Equal("Max Value 2.5 21.75", Row(daily, 50))
            Assert.Equal("01/04/2024 10:00 4 23.5", Row(daily, 60))
            Assert.Equal("01/04/2024 11:00 5 22.5", Row(daily, 61))
            Assert.Equal("Time 10:00 11:00", Row(daily, 97))
            Assert.Equal("Min Value 4 22.5", Row(daily, 98))
            Assert.Equal("Max Value 5 23.5", Row(daily, 100))

            Dim monthly As ISheet = book.GetSheet("Monthly Data")
            ' Monthly Data lists one averaged row per day, stamped 23:59, in blocks per month at
            ' rows 10 and 60.
            Assert.Equal("31/03/2024 23:59 2 21", Row(monthly, 10))
            Assert.Equal("Min Average 2 21", Row(monthly, 47))
            Assert.Equal("01/04/2024 23:59 4.5 23", Row(monthly, 60))
            ' Row 98 is row 48 of the April block, where each channel's date is shown.
            Assert.Equal("Date 01/04/2024 01/04/2024", Row(monthly, 98))

            Dim annual As ISheet = book.GetSheet("Annual Data")
            Assert.Equal("2024 03 2 21", Row(annual, 10))
            Assert.Equal("2024 04 4.5 23", Row(annual, 11))
            ' Row 26 gives the month of each channel's lowest value.
            Assert.Equal("Date 03/2024 03/2024", Row(annual, 26))
            Assert.Equal("Max Average 4.5 23", Row(annual, 29))

            Assert.Equal("01/04/2024 23:59 9 46", Row(book.GetSheet("Monthly Discharge"), 60))
            Dim discharge As ISheet = book.GetSheet("Annual Discharge")
            Assert.Equal("2024 03 6 63", Row(discharge, 10))
            Assert.Equal("Date 03/2024 04/2024", Row(discharge, 26))
            ' Totals add the month rows: flow 6 + 9 = 15, level 63 + 46 = 109. Row 132 shows the
            ' flow minimum falling in March and the level minimum in April.
            Assert.Equal("Total 15 109", Row(discharge, 31))

            ' One chart per year and channel, each in its own 50-row block.
            Assert.Equal({"7,1", "57,1"}, Charts(book.GetSheet("Monthly Average Chart")))
            ' Anchor rows 7 and 57 are Excel rows 8 and 58.
            Assert.Equal({"7,1", "57,1"}, Charts(book.GetSheet("Annual Average Chart")))

            ' The template's styles and merges reach the file.
            Assert.Equal(FillPattern.SolidForeground, daily.GetRow(47).GetCell(12).CellStyle.FillPattern)
            Assert.Contains(daily.MergedRegions, Function(m) m.FormatAsString() = "K2:M6")
            ' The named range spans the first day block's data rows, B10 to M43.
            Assert.Equal("'Daily Data'!$B$10:$M$43", book.GetName("G_Uarange0").RefersToFormula)
        End Using
    End Sub

    <Fact>
    Public Sub ExampleToXlsHoldsTheSameTables()
        ' "0" selects the .xls format, whose file is read back with HSSFWorkbook.
        Assert.Contains("Excel Saved", Run(Example(), "0", _folder, "00:42", "1", "1", "1"))
        Using book As IWorkbook = New HSSFWorkbook(File.OpenRead(_folder & "example.xls"))
            Assert.Equal(AllSheets, SheetNames(book))
            Assert.Equal("01/04/2024 00:30 2 21", Row(book.GetSheet("Daily Data"), 12))
            Assert.Equal("2024 04 4.5 23", Row(book.GetSheet("Annual Data"), 11))
            Assert.Equal("Total 15 109", Row(book.GetSheet("Annual Discharge"), 31))
            Assert.Equal({"7,1", "57,1"}, Charts(book.GetSheet("Annual Average Chart")))
        End Using
    End Sub

    <Fact>
    Public Sub RowTypesReachTheirStoresAndOnlyReadingsMoveBeforeTheSeparator()
        Dim data As String = _folder & "types.txt"
        ' The first five lines are preamble. The three lines with three empty leading fields carry
        ' channel names, units and a third header row; data lines follow.
        File.WriteAllLines(data, {"S", "C", "D", "N", "-", "|||A|B|", "|||u|v|", "|||1|2|",
            "01/01/2024|00:30|INS|7|8|", "01/01/2024|12:00|INS|9|10|", "01/01/2024|00:10|AVG|5|6|",
            "01/01/2024|00:10|TOP|3|4|", "01/01/2024|12:00|XYZ|100|100|"})
        ' Discharge is on and both charts are off, so five sheets are expected.
        Run(data, "1", _folder, "00:42", "1", "0", "0")
        Using book As IWorkbook = WorkbookFactory.Create(_folder & "types.xlsx")
            Assert.Equal({"Daily Data", "Monthly Data", "Monthly Discharge", "Annual Data", "Annual Discharge"}, SheetNames(book))
            ' The 00:30 reading falls into 31/12/2023, the previous day and year.
            Dim daily As ISheet = book.GetSheet("Daily Data")
            Assert.Equal("01/01/2024 00:30 7 8", Row(daily, 10))
            ' The 31/12/2023 block holds only the 00:30 reading, so its second row is empty.
            Assert.Equal("", Row(daily, 11))
            Assert.Equal("01/01/2024 12:00 9 10", Row(daily, 60))
            ' Zero-based row 109 is Excel row 110, where a third day block would start. Its
            ' absence shows the XYZ line added no day.
            Assert.Null(daily.GetRow(109))
            ' Averages and totals keep their stamped day.
            Assert.Equal("01/01/2024 00:10 5 6", Row(book.GetSheet("Monthly Data"), 10))
            Assert.Equal("2024 01 5 6", Row(book.GetSheet("Annual Data"), 10))
            Assert.Equal("01/01/2024 00:10 3 4", Row(book.GetSheet("Monthly Discharge"), 10))
            Assert.Equal("Total 3 4", Row(book.GetSheet("Annual Discharge"), 31))
        End Using
    End Sub

    <Fact>
    Public Sub ExportWithoutAveragesOrTotalsGivesEmptySheets()
        Dim data As String = _folder & "readings.txt"
        ' The only data line is an ANL reading, so no average or total rows exist.
        File.WriteAllLines(data, {"S", "C", "D", "N", "-", "|||A|B|", "|||u|v|", "|||1|2|", "01/01/2024|12:00|ANL|7|8|"})
        Assert.Contains("Excel Saved", Run(data, "1", _folder, "00:42", "1", "1", "1"))
        Using book As IWorkbook = WorkbookFactory.Create(_folder & "readings.xlsx")
            Assert.Equal(AllSheets, SheetNames(book))
            Assert.Equal("01/01/2024 12:00 7 8", Row(book.GetSheet("Daily Data"), 10))
            ' Zero-based row 9 is Excel row 10, the first month row of Annual Data.
            Assert.Null(book.GetSheet("Annual Data").GetRow(9))
        End Using
    End Sub

    <Fact>
    Public Sub EmptyFieldsAreLeftOutOfExtremesMeansAndTotals()
        Dim data As String = _folder & "gaps.txt"
        ' Blank fields are skipped, not read as zero. January flow averages 3 and 5 give a mean of
        ' 4, a minimum of 3 on 02/01 and a maximum of 5. Level averages 2 and 4 give a mean of 3.
        ' The TOT level total is 2 + 4 + 7 = 13.
        File.WriteAllLines(data, {"S", "C", "D", "N", "-", "|||A|B|", "|||u|v|", "|||1|2|", "01/01/2024|12:00|ANL|7|8|",
            "01/01/2024|23:59|ORT||2|", "02/01/2024|23:59|ORT|3|4|", "03/01/2024|23:59|ORT|5||", "01/02/2024|23:59|ORT||7|",
            "01/01/2024|23:59|TOT||2|", "02/01/2024|23:59|TOT|3|4|", "01/02/2024|23:59|TOT||7|"})
        Assert.Contains("Excel Saved", Run(data, "1", _folder, "00:42", "1", "1", "1"))
        Using book As IWorkbook = WorkbookFactory.Create(_folder & "gaps.xlsx")
            Dim monthly As ISheet = book.GetSheet("Monthly Data")
            Assert.Equal("Date 02/01/2024 01/01/2024", Row(monthly, 45))
            Assert.Equal("Min Average 3 2", Row(monthly, 47))
            Assert.Equal("Max Average 5 4", Row(monthly, 50))
            Dim annual As ISheet = book.GetSheet("Annual Data")
            Assert.Equal("2024 01 4 3", Row(annual, 10))
            ' February flow is blank, so only the level mean of 7 appears.
            Assert.Equal("2024 02 7", Row(annual, 11))
            ' The flow minimum uses January alone (4), because February has no flow value.
            Assert.Equal("Min Average 4 3", Row(annual, 27))
            Assert.Equal("Total 3 13", Row(book.GetSheet("Annual Discharge"), 31))
            Assert.Equal({"7,1", "57,1"}, Charts(book.GetSheet("Annual Average Chart")))
        End Using
    End Sub

    <Fact>
    Public Sub HeaderLinesWithLeadingFieldsAreNotData()
        Dim data As String = _folder & "header.txt"
        File.WriteAllLines(data, {"S", "C", "D", "N", "-", "d|t|T|A|B|", "d|t|T|u|v|", "d|t|T|1|2|",
            "01/01/2024|12:00|ANL|7|8|", "01/01/2024|23:59|ORT|5|6|"})
        ' A "1" selects .xlsx and all three flags are "0". Header lines whose leading fields are
        ' filled must still be read as headers, not data.
        Assert.Contains("Excel Saved", Run(data, "1", _folder, "00:42", "0", "0", "0"))
        Using book As IWorkbook = WorkbookFactory.Create(_folder & "header.xlsx")
            Dim daily As ISheet = book.GetSheet("Daily Data")
            ' Row 8 takes the channel names A and B from the first header line.
            Assert.Equal("Date Time A B", Row(daily, 8))
            Assert.Equal("01/01/2024 12:00 7 8", Row(daily, 10))
        End Using
    End Sub

    <Fact>
    Public Sub MissingSaveFolderEndsWithAFailureCode()
        ' Because the save folder does not exist, saving must fail with exit code 1.
        Dim output As String = Run(Example(), "1", _folder & "missing/", "00:42", "1", "0", "0")
        Assert.DoesNotContain("Excel Saved", output)
        Assert.Equal(1, ExitCode)
    End Sub

    <Fact>
    Public Sub DischargeOnlyAtOneAndTheAnnualChartOnWhenLeftOut()
        ' Only six arguments are given. The discharge flag "2" leaves discharge off, and the
        ' missing seventh argument leaves the annual chart on.
        Run(Example(), "1", _folder, "00:42", "2", "0")
        Using book As IWorkbook = WorkbookFactory.Create(_folder & "example.xlsx")
            Assert.Equal({"Daily Data", "Monthly Data", "Annual Data", "Annual Average Chart"}, SheetNames(book))
        End Using
    End Sub
End Class
