' Reads a pipe-separated logger export named on the command line, sorts its rows by record type
' into the XLS stores, and writes a workbook of daily, monthly and annual tables, optional
' discharge tables and optional charts. Main takes positional arguments and sets a Turkish culture
' with comma decimals, which the value and date parsing relies on. It then passes the folders and
' format choice to XLS.XLS, calls itemtumsil on the stores and calls ProcessFile. ProcessFile
' reads the first eight lines as a header and the rest as data rows, then builds the sheets in a
' fixed order and saves last. Each table method first creates a 50-row template block for every
' group and then fills rows at fixed offsets from each block's start. The annual and chart methods
' refill AveOrtData or SumTopData per year with monthly means or sums.
Imports System.IO
Imports XLS.XLS
Imports System.Threading
Imports System.Globalization
Imports XLS

Module Module1
    ''' <summary>
    ''' Every SyncLock in this module uses this object, so Message and Kaydet calls made from here
    ''' run one at a time.
    ''' </summary>
    Private [lock] As New Object()
    <MTAThread>
    Sub Main(sArgs As String())
        ' The handler below has an empty body, so process exit runs no extra work from here.
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf CurrentDomain_ProcessExit

        ' Passing False ignores user overrides of the regional settings, and the separators are
        ' then set explicitly: comma for decimals and dot for groups. CDec in ProcessFile and
        ' Date.Parse in the chart methods read text with this current-thread culture.
        Dim cltr As CultureInfo = New CultureInfo("tr-TR", False)
        cltr.NumberFormat.CurrencyDecimalSeparator = ","
        cltr.NumberFormat.CurrencyGroupSeparator = "."
        cltr.NumberFormat.NumberDecimalSeparator = ","
        cltr.NumberFormat.NumberGroupSeparator = "."
        cltr.NumberFormat.PercentDecimalSeparator = ","
        cltr.NumberFormat.PercentGroupSeparator = "."
        Thread.CurrentThread.CurrentCulture = cltr

        ' Defaults apply when an argument is absent: format 1 and both charts on. DosyaSaat starts
        ' at zero. Discharge starts at 1, but DoDischarge only turns on from argument 4, which the
        ' six-argument check makes mandatory.
        Dim inputFile As String = ""
        Dim ExcelTur As Integer = 1
        Dim KayitYolu As String = ""
        Dim DosyaSaat As TimeSpan
        Dim Discharge As Integer = 1
        Dim AylikChart As Integer = 1
        Dim YillikChart As Integer = 1
        Dim DoDischarge As Boolean = False

        ' With no arguments the usage list is printed in argument order and nothing else runs.
        If sArgs.Length = 0 Then

            Console.WriteLine("Data File Full Path")
            Console.WriteLine("Excel Version 2003 -> 0 2007-2010-2013-2016 -> 1")
            Console.WriteLine("Save Folder")
            Console.WriteLine("Daily Seperator -> 00:42")
            Console.WriteLine("Discharges On->1 Off->0")
            Console.WriteLine("Monthly Average Chart On->1 Off->0")
            Console.WriteLine("Annual Average Chart On->1 Off->0")
            Exit Sub
        Else
            ' Arguments are positional. Each one is echoed, and any beyond the seventh are echoed
            ' but not used.
            For i As Integer = 0 To sArgs.Length - 1
                Console.WriteLine("Parameters " + sArgs(i) + "!")

                If i = 0 Then
                    inputFile = sArgs(i)
                ElseIf i = 1 Then
                    ' Per the usage text, 0 selects the 2003 format and 1 the later ones.
                    ExcelTur = Convert.ToInt32(sArgs(i))
                ElseIf i = 2 Then
                    KayitYolu = sArgs(i)
                ElseIf i = 3 Then
                    ' The separator uses the invariant "g" format, such as "00:42". If parsing
                    ' fails, DosyaSaat stays zero, so no reading is ever moved to the previous day.
                    TimeSpan.TryParseExact(sArgs(i), "g", CultureInfo.InvariantCulture, DosyaSaat)
                ElseIf i = 4 Then
                    Discharge = Convert.ToInt32(sArgs(i))
                    ' Only the exact value 1 turns the discharge sheets on; any other number
                    ' leaves them off.
                    If Discharge = 1 Then DoDischarge = True
                ElseIf i = 5 Then
                    AylikChart = Convert.ToInt32(sArgs(i))
                ElseIf i = 6 Then
                    YillikChart = Convert.ToInt32(sArgs(i))
                End If
            Next
        End If

        ' At least six arguments are required, so only the annual chart flag can be left out, and
        ' it then defaults to on (YillikChart = 1).
        If String.IsNullOrEmpty(inputFile) Or String.IsNullOrEmpty(ExcelTur) Or String.IsNullOrEmpty(KayitYolu) Or sArgs.Length < 6 Then
            Console.WriteLine("")
            Console.WriteLine("Error Message : Wrong input data")
            Exit Sub
        End If

        Try

            ' Uri needs an absolute path. A relative one throws UriFormatException, and the Catch
            ' below prints its message.
            Dim sourceUri As New Uri(inputFile)
            ' For a source path such as C:\data\site1.txt, these give site1.txt, then site1 and
            ' C:\data.
            Dim DosyaAdi As String = System.IO.Path.GetFileName(sourceUri.LocalPath)
            Dim AlanAdi As String = System.IO.Path.GetFileNameWithoutExtension(DosyaAdi)
            Dim DosyaKlasor As String = System.IO.Path.GetDirectoryName(sourceUri.LocalPath)
            Dim targetUri As New Uri(KayitYolu)

            ' GetDirectoryName takes the parent of the given path, so C:\out\ gives C:\out, while
            ' C:\out without the trailing backslash gives C:\.
            Dim KayitKlasoru As String = System.IO.Path.GetDirectoryName(targetUri.LocalPath)


            ' The source folder, bare file name, save folder and format choice go to XLS.XLS
            ' before any sheet is built.
            XLS.XLS.DosyaKlasoru(DosyaKlasor)
            XLS.XLS.Dosyaismi(AlanAdi)
            XLS.XLS.KayitKlasoru(KayitKlasoru)

            XLS.XLS.ExcelTuru(ExcelTur)

            ' itemtumsil runs on these stores before ProcessFile adds this file's rows to them.
            XLS.AllData.itemtumsil()
            XLS.AllMaxData.itemtumsil()
            XLS.AllMinData.itemtumsil()
            XLS.AllOrtData.itemtumsil()
            XLS.AveOrtData.itemtumsil()
            XLS.SumTopData.itemtumsil()



            ' Any exception raised while reading, parsing or building the workbook reaches the
            ' Catch below, which prints only its message.
            ProcessFile(inputFile, AylikChart, YillikChart, DosyaSaat, DoDischarge)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

    End Sub
    Private Sub CurrentDomain_ProcessExit(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' A channel field's value; an empty field, stored as "", has none, so means and sums leave it out.
    ''' </summary>
    Private Function KanalDegeri(ByVal alan As Object) As Decimal?
        ' Only the "" placeholder written by ProcessFile is a String; every other channel field is
        ' a Decimal. When a channel has no value in any of a month's rows, Average returns Nothing
        ' while Sum returns 0.
        Return If(TypeOf alan Is String, Nothing, CType(alan, Decimal?))
    End Function
    ''' <summary>
    ''' Runs in two phases: it parses every line into the XLS stores, then builds sheets from those
    ''' stores. The sheet methods read only the stores, so parsing must finish before the first of
    ''' them runs.
    ''' </summary>
    Private Sub ProcessFile(ByVal inputFile As String, ByVal AylikChart As SByte, ByVal YillikChart As SByte, ByVal DosyaSaat As TimeSpan, ByVal DoDischarge As Boolean)

        ' The whole file is read at once. The index i below is the physical line number, so a
        ' blank header line still uses up its position.
        Dim DosyaIcerigi() As String = File.ReadAllLines(inputFile) 'Dosya İçeriğini okuduk! 
        Dim OkunanVeri As String = String.Empty


        Dim kanalismi() As String
        Dim kanalbirimi() As String
        Dim kanaldeger() As String


        For i As Integer = 0 To DosyaIcerigi.Length - 1


            OkunanVeri = DosyaIcerigi(i).Trim()

            If Not String.IsNullOrEmpty(OkunanVeri) Then
                Select Case i
                    Case 0
                        istisim(OkunanVeri)
                    Case 1
                        istkod(OkunanVeri)
                    Case 2
                        kurulumtarih(OkunanVeri)
                    Case 3
                        cihazserial(OkunanVeri)
                    Case 4

                    Case 5
                        ' Channel columns are fields 3 through the second-to-last; the last field
                        ' is not taken. For a|b|c|T1|T2| the split gives 6 fields, so the array
                        ' gets upper bound 1 and holds T1 and T2.
                        ReDim Preserve kanalismi(OkunanVeri.Split("|").Count - 5)
                        For o As Integer = 3 To OkunanVeri.Split("|").Count - 2
                            kanalismi(o - 3) = OkunanVeri.Split("|")(o)
                        Next o
                        XLS.XLS.kanalismi(kanalismi)

                    Case 6
                        ReDim Preserve kanalbirimi(OkunanVeri.Split("|").Count - 5)
                        For o As Integer = 3 To OkunanVeri.Split("|").Count - 2
                            kanalbirimi(o - 3) = OkunanVeri.Split("|")(o)
                        Next o
                        XLS.XLS.kanalbirim(kanalbirimi)

                    Case 7
                        ReDim Preserve kanaldeger(OkunanVeri.Split("|").Count - 5)
                        For o As Integer = 3 To OkunanVeri.Split("|").Count - 2
                            kanaldeger(o - 3) = OkunanVeri.Split("|")(o)
                        Next o
                        XLS.XLS.kanaldeger(kanaldeger)
                End Select
            End If

            If Not String.IsNullOrEmpty(OkunanVeri) Then
                ' Data rows start after the eight header lines, whatever the header's first fields hold.
                If OkunanVeri.IndexOf("|") > 0 And i > 7 Then

                    Dim Tarihi As Date
                    ' Field 0 is the date as dd/MM/yyyy and field 1 the time in invariant g form;
                    ' a failed parse leaves the variable at its default. Aysonu and YilSonu are
                    ' the first day of the month and of the year, and serve as grouping keys.
                    Date.TryParseExact(OkunanVeri.Split("|")(0), "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, Tarihi)

                    Dim Aysonu As New Date(Tarihi.Year, Tarihi.Month, 1)
                    Dim YilSonu As New Date(Tarihi.Year, 1, 1)

                    Dim timespn As TimeSpan
                    TimeSpan.TryParseExact(OkunanVeri.Split("|")(1), "g", CultureInfo.InvariantCulture, timespn)

                    ' A reading earlier than the day separator is counted in the previous day.
                    ' With a separator of 00:42, a row on the 1st of a month at 00:30 is stored
                    ' under the last day of the previous month, and its month and year keys move
                    ' with it.
                    If timespn < DosyaSaat Then
                        Tarihi = Tarihi.AddDays(-1)
                        Aysonu = New Date(Tarihi.Year, Tarihi.Month, 1)
                        YilSonu = New Date(Tarihi.Year, 1, 1)
                    End If

                    ' Holds one entry per channel column, in header order: a Decimal, or "" for an
                    ' empty field.
                    Dim arrs As New ArrayList

                    For FC As Integer = 3 To OkunanVeri.Split("|").Count - 2
                        If String.IsNullOrEmpty(OkunanVeri.Split("|")(FC)) Then
                            arrs.Add("")
                        Else
                            ' Dots become commas because the culture set in Main reads the comma
                            ' as the decimal point: 12.5 becomes 12,5 and converts to 12.5. Text
                            ' that is not a number makes CDec throw, which Main's Catch reports.
                            arrs.Add(CDec(OkunanVeri.Split("|")(FC).Replace(".", ",")))
                        End If
                    Next

                    ' Field 2 picks the store: ANL and INS go to AllData, MIN to AllMinData, MAX
                    ' to AllMaxData, ORT and AVG to AllOrtData, and TOP and TOT to AllTopData.
                    ' Rows of any other type are dropped.
                    If OkunanVeri.Split("|")(2) = "ANL" Then

                        XLS.AllData.ItemEkle(Tarihi, timespn, arrs, Aysonu, YilSonu)

                    Else
                        If OkunanVeri.Split("|")(2) = "INS" Then

                            XLS.AllData.ItemEkle(Tarihi, timespn, arrs, Aysonu, YilSonu)

                        Else
                            If OkunanVeri.Split("|")(2) = "MIN" Then

                                XLS.AllMinData.ItemEkle(Tarihi, timespn, arrs, Aysonu, YilSonu)

                            Else
                                If OkunanVeri.Split("|")(2) = "MAX" Then

                                    XLS.AllMaxData.ItemEkle(Tarihi, timespn, arrs, Aysonu, YilSonu)

                                Else
                                    If OkunanVeri.Split("|")(2) = "ORT" Then
                                        ' This undoes the shift applied above, so average rows
                                        ' keep the date written in the file. A row at 00:30 that
                                        ' was moved back a day is moved forward again.
                                        If timespn < DosyaSaat Then
                                            Tarihi = Tarihi.AddDays(1)
                                            Aysonu = New Date(Tarihi.Year, Tarihi.Month, 1)
                                            YilSonu = New Date(Tarihi.Year, 1, 1)
                                        End If
                                        XLS.AllOrtData.ItemEkle(Tarihi, timespn, arrs, Aysonu, YilSonu)

                                    Else
                                        If OkunanVeri.Split("|")(2) = "AVG" Then
                                            If timespn < DosyaSaat Then
                                                Tarihi = Tarihi.AddDays(1)
                                                Aysonu = New Date(Tarihi.Year, Tarihi.Month, 1)
                                                YilSonu = New Date(Tarihi.Year, 1, 1)
                                            End If
                                            XLS.AllOrtData.ItemEkle(Tarihi, timespn, arrs, Aysonu, YilSonu)

                                        Else
                                            If OkunanVeri.Split("|")(2) = "TOP" Then
                                                ' Discharge totals get the same reversal as the
                                                ' average rows, so they also keep their file date.
                                                If timespn < DosyaSaat Then
                                                    Tarihi = Tarihi.AddDays(1)
                                                    Aysonu = New Date(Tarihi.Year, Tarihi.Month, 1)
                                                    YilSonu = New Date(Tarihi.Year, 1, 1)
                                                End If
                                                XLS.AllTopData.ItemEkle(Tarihi, timespn, arrs, Aysonu, YilSonu)

                                            Else
                                                If OkunanVeri.Split("|")(2) = "TOT" Then
                                                    If timespn < DosyaSaat Then
                                                        Tarihi = Tarihi.AddDays(1)
                                                        Aysonu = New Date(Tarihi.Year, Tarihi.Month, 1)
                                                        YilSonu = New Date(Tarihi.Year, 1, 1)
                                                    End If
                                                    XLS.AllTopData.ItemEkle(Tarihi, timespn, arrs, Aysonu, YilSonu)

                                                Else

                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' Progress messages are written under the shared lock.
        SyncLock [lock]
            Message("Excel Creating")
        End SyncLock

        ' Workbook, sheet, chart and series setup runs once, before any of the sheet methods
        ' below.
        YeniExcel()
        SheetTemizle()
        YeniChart()
        YeniSeries()


        SyncLock [lock]
            Message("Excel Daily Data Tables")
        End SyncLock
        ' The daily sheet receives the separator so it can re-shift early readings when it writes
        ' their dates.
        GunlukCizelgeler(DosyaSaat)


        SyncLock [lock]
            Message("Excel Monthly Average Tables")
        End SyncLock
        AylikCizelgeler()

        ' Both discharge sheets read AllTopData, which only TOP and TOT rows fill.
        If DoDischarge Then
            SyncLock [lock]
                Message("Excel Monthly DisCharge Tables")
            End SyncLock
            AylikDischarge()
        End If


        SyncLock [lock]
            Message("Excel Annual Average Tables")
        End SyncLock
        YillikCizelgeler()


        If DoDischarge Then
            SyncLock [lock]
                Message("Excel Annual DisCharge Tables")
            End SyncLock
            YillikDischarge()
        End If

        SyncLock [lock]
            Message("Excel Bitti")
        End SyncLock

        ' AylikChart controls GunlukGrafik, which plots every average row of a year. YillikChart
        ' controls YillikGrafik, which plots monthly means.
        If AylikChart = 1 Then GunlukGrafik()
        If YillikChart = 1 Then YillikGrafik()

        SyncLock [lock]
            Message("Excel Created")
        End SyncLock

        SyncLock [lock]
            ' Saving comes last, after every sheet and chart has been written.
            Kaydet()
        End SyncLock

    End Sub

    ''' <summary>
    ''' Lays out one or more 50-row blocks per day. Each block holds up to 34 readings starting at
    ''' its row 9, with minimum values and times at row 46 and maximum values and times at row 48. A
    ''' day with more readings continues in the next block.
    ''' </summary>
    Private Sub GunlukCizelgeler(ByVal dosyasaati As TimeSpan)

        Dim sayfaAdi As String = "Daily Data" 'Excel Sayfa Adı            

        Dim alllist As IList(Of itemslist) = AllData.All

        Dim allmaxlist As IList(Of itemmax) = AllMaxData.AllMax

        Dim allminlist As IList(Of itemmin) = AllMinData.AllMin


        ' allcomparer decides which items are kept, and each kept item is used only for its Tarih
        ' below.
        Dim alltarih As IEnumerable(Of itemslist) = alllist.Distinct(New allcomparer)
        Dim _toplamSigma As UInteger
        Dim _toplamCizelge As UInteger

        Sheetisim(sayfaAdi)
        SayfaOzellikleri()


        ' This first pass only counts blocks, so that every template exists before any data is
        ' written. A day with 70 readings needs Ceiling(70 / 34) = 3 blocks, and their templates
        ' start at rows 0, 50 and 100.
        For a As Integer = 0 To alltarih.Count - 1
            Dim satirIteminTarihi = alltarih(a).Tarih

            Dim itemsatir = From ilist In alllist
                       Where ilist.Tarih = satirIteminTarihi Select ilist

            Dim itemsatiradet As Integer = Math.Ceiling((itemsatir.Count() / 34))
            _toplamSigma += itemsatiradet
        Next

        For i As Integer = 0 To _toplamSigma - 1
            TemplateGun(50 * i)
        Next

        _toplamCizelge = 0
        For c As Integer = 0 To alltarih.Count - 1
            Dim cizelgeYil = alltarih(c).Tarih
            Dim itemsatirlar = From ilist In alllist
                       Where ilist.Tarih = cizelgeYil Select ilist
            Dim itemMaxIlist = From ilist In allmaxlist
                       Where ilist.Tarih = cizelgeYil Select ilist
            Dim itemMinIlist = From ilist In allminlist
                       Where ilist.Tarih = cizelgeYil Select ilist

            Dim arrsmax As New ArrayList
            Dim arrmaxsaat As New ArrayList

            ' These lists stay empty for a day that has no MAX rows; the MIN lists below behave
            ' the same way.
            If itemMaxIlist.Count > 0 Then
                For s As UInteger = 0 To itemMaxIlist.Count - 1
                    arrsmax.Add(itemMaxIlist(s).Dizi(s))
                    arrmaxsaat.Add(itemMaxIlist(s).Saat.ToString("hh\:mm"))
                Next
            End If


            Dim arrs As New ArrayList
            Dim arrsmin As New ArrayList

            If itemMinIlist.Count > 0 Then
                For s As UInteger = 0 To itemMinIlist.Count - 1
                    arrs.Add(itemMinIlist(s).Dizi(s))
                    arrsmin.Add(itemMinIlist(s).Saat.ToString("hh\:mm"))
                Next
            End If

            ' _toplamCizelge is the running block index across all days. It advances when a day
            ' passes 34 readings and again after each day. With 40 readings on the first day,
            ' reading 34 goes to row 0 + 50 + 9 = 59 in the second block, and the next day starts
            ' in the third block.
            For b As UInteger = 0 To itemsatirlar.Count - 1

                If (((b Mod 34) = 0) And Not (b = 0)) Then _toplamCizelge = _toplamCizelge + 1

                ' Rows that ProcessFile stored a day early get their file date back for display.
                ' They still stay in the block of the day they were grouped under.
                If itemsatirlar(b).Saat < dosyasaati Then
                    SaatlikVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 9), itemsatirlar(b).Tarih.AddDays(1), itemsatirlar(b).Saat, itemsatirlar(b).Dizi)
                Else
                    SaatlikVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 9), itemsatirlar(b).Tarih, itemsatirlar(b).Saat, itemsatirlar(b).Dizi)
                End If


                ' The min and max rows are written at the start of each block, so every block of a
                ' day carries the same min and max values.
                If (b Mod 34) = 0 Then
                    MinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 46), arrs, arrsmin)
                    MinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 48), arrsmax, arrmaxsaat)
                End If

            Next
            _toplamCizelge = _toplamCizelge + 1
        Next


    End Sub
    ''' <summary>
    ''' Builds one 50-row block per month of average rows, with readings from row 9. The per-channel
    ''' minimum goes at row 44 and the maximum at row 47, each with its time and date. Templates for
    ''' all months are created before any data is written.
    ''' </summary>
    Private Sub AylikCizelgeler()


        Dim sayfaAdi As String = "Monthly Data" 'Excel Sayfa Adı

        Dim allortlist = AllOrtData.AllOrt

        ' ortcompareryilay keeps one item per month. Its Yilay is the filter key, and its Dizi
        ' count sets how many channels are scanned.
        Dim allyilayorts As IEnumerable(Of itemort) = allortlist.Distinct(New ortcompareryilay)
        'Bütün yılay değerlerini listele!
        Dim _toplamCizelge As UInteger

        Sheetisim(sayfaAdi)
        SayfaOzellikleri()


        For i As Integer = 0 To allyilayorts.Count - 1
            TemplateAy(50 * i)
        Next

        _toplamCizelge = 0
        For c As Integer = 0 To allyilayorts.Count - 1
            Dim cizelgeYil = allyilayorts(c).Yilay
            Dim itemsatirlar = From ilist In allortlist
                       Where ilist.Yilay = cizelgeYil Select ilist

            Dim arrsmax As New ArrayList
            Dim arrmaxsaat As New ArrayList
            Dim arrmaxtarih As New ArrayList

            If itemsatirlar.Count > 0 Then
                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    ' This finds the highest value per channel among the month's average rows,
                    ' along with that row's time and date. When values tie, the earliest loaded
                    ' row wins. Empty fields sort last.
                    Dim item = allortlist.Where(Function(x) x.Yilay = cizelgeYil).OrderBy(Function(x) TypeOf x.Dizi(_s) Is String).ThenByDescending(Function(x) x.Dizi(_s))
                    arrsmax.Add(item(0).Dizi(s))
                    arrmaxsaat.Add(item(0).Saat.ToString("hh\:mm"))
                    arrmaxtarih.Add(item(0).Tarih.ToString("dd\/MM\/yyyy"))
                Next
            End If


            Dim arrs As New ArrayList
            Dim arrsmin As New ArrayList
            Dim arrmintarihi As New ArrayList


            If itemsatirlar.Count > 0 Then
                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    ' This is the minimum counterpart of the search above: smallest value first,
                    ' with empty fields still last. For channel values 5, empty and 3, the order
                    ' is 3, 5, empty, so 3 and its row's time and date are taken.
                    Dim item = allortlist.Where(Function(x) x.Yilay = cizelgeYil).OrderBy(Function(x) TypeOf x.Dizi(_s) Is String).ThenBy(Function(x) x.Dizi(_s))
                    arrs.Add(item(0).Dizi(s))
                    arrsmin.Add(item(0).Saat.ToString("hh\:mm"))
                    arrmintarihi.Add(item(0).Tarih.ToString("dd\/MM\/yyyy"))
                Next
            End If

            For b As UInteger = 0 To itemsatirlar.Count - 1

                ' Dates are written as stored, because average rows already carry their file date.
                SaatlikVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 9), itemsatirlar(b).Tarih, itemsatirlar(b).Saat, itemsatirlar(b).Dizi)

                If (b Mod 34) = 0 Then
                    AylikMinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 44), arrs, arrsmin, arrmintarihi)
                    AylikMinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 47), arrsmax, arrmaxsaat, arrmaxtarih)
                End If
            Next

            _toplamCizelge = _toplamCizelge + 1

        Next


    End Sub
    ''' <summary>
    ''' For each year, the monthly mean of every channel is computed from the average rows and
    ''' stored in AveOrtData. The means are written one month per row from row 9 of the year's
    ''' block, with the lowest monthly mean at row 25 and the highest at row 27, each labelled
    ''' MM/yyyy.
    ''' </summary>
    Private Sub YillikCizelgeler()


        Dim sayfaAdi As String = "Annual Data" 'Excel Sayfa Adı

        Dim allortlist = AllOrtData.AllOrt

        Dim allyilayorts As IEnumerable(Of itemort) = allortlist.Distinct(New ortcompareryil)
        Dim _toplamCizelge As UInteger

        Sheetisim(sayfaAdi)
        SayfaOzellikleri()


        For i As Integer = 0 To allyilayorts.Count - 1
            TemplateYil(50 * i)
        Next

        _toplamCizelge = 0
        For c As Integer = 0 To allyilayorts.Count - 1

            Dim cizelgeYil = allyilayorts(c).Yil
            ' These are the months present in that year, one item each through ortcompareryilay.
            Dim aylayListe = allortlist.Where(Function(x) x.Yil = cizelgeYil).Distinct(New ortcompareryilay)

            ' itemtumsil runs before each year's means are added, and the read below also filters
            ' by Yil.
            AveOrtData.itemtumsil()

            For k As UInteger = 0 To aylayListe.Count - 1

                Dim _k As UInteger : _k = k

                Dim arrsort As New ArrayList

                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    Dim ort As Decimal? = allortlist.Where(Function(x) x.Yilay = aylayListe(_k).Yilay).Average(Function(x) KanalDegeri(x.Dizi(_s)))
                    If IsNothing(ort) Then
                        arrsort.Add("")
                    Else
                        ' This is one channel's mean over the month's rows that hold a value for
                        ' it; empty fields are left out. Rows holding 2, 4 and 9 give 5.
                        arrsort.Add(ort)
                    End If

                Next

                AveOrtData.ItemEkle(arrsort, aylayListe(_k).Yilay, aylayListe(_k).Yil)

            Next

            Dim avortalamasatirlar = AveOrtData.AveOrt
            Dim ortalamaYil As Date = allyilayorts(c).Yil
            Dim itemsatirlar = From ilist In avortalamasatirlar
                        Where ilist.Yil = ortalamaYil Select ilist


            Dim arrsmax As New ArrayList
            Dim arrmaxtarih As New ArrayList

            If itemsatirlar.Count > 0 Then
                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    ' Among the year's monthly means, the highest comes first and empty months
                    ' come last. A channel with means 3, 7 and empty therefore reports 7 and that
                    ' month.
                    Dim item = avortalamasatirlar.Where(Function(x) x.Yil = ortalamaYil).OrderBy(Function(x) TypeOf x.Dizi(_s) Is String).ThenByDescending(Function(x) x.Dizi(_s))
                    arrsmax.Add(item(0).Dizi(s))
                    arrmaxtarih.Add(item(0).Yilay.ToString("MM\/yyyy"))
                Next
            End If


            Dim arrs As New ArrayList
            Dim arrmintarihi As New ArrayList

            If itemsatirlar.Count > 0 Then
                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    Dim item = avortalamasatirlar.Where(Function(x) x.Yil = ortalamaYil).OrderBy(Function(x) TypeOf x.Dizi(_s) Is String).ThenBy(Function(x) x.Dizi(_s))
                    arrs.Add(item(0).Dizi(s))
                    arrmintarihi.Add(item(0).Yilay.ToString("MM\/yyyy"))
                Next
            End If

            For b As UInteger = 0 To itemsatirlar.Count - 1

                ' Months fill rows 9 onward, so a full year of 12 months uses rows 9 to 20 of the
                ' block, above the min and max rows.
                YillikVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 9), itemsatirlar(b).Yilay, itemsatirlar(b).Dizi)

                If (b Mod 34) = 0 Then
                    YillikMinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 25), arrs, arrmintarihi)
                    YillikMinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 27), arrsmax, arrmaxtarih)
                End If

            Next

            _toplamCizelge = _toplamCizelge + 1

        Next


    End Sub
    ''' <summary>
    ''' For each year, each channel's TOP and TOT values are summed per month into SumTopData. The
    ''' monthly sums are written from row 9, with the smallest at row 25, the largest at row 27 and
    ''' the year total at row 29.
    ''' </summary>
    Private Sub YillikDischarge()


        Dim sayfaAdi As String = "Annual Discharge" 'Excel Sayfa Adı

        Dim allortlist = AllTopData.AllTop

        Dim allyilayorts As IEnumerable(Of itemtop) = allortlist.Distinct(New topcompareryil)
        Dim _toplamCizelge As UInteger

        Sheetisim(sayfaAdi)
        SayfaOzellikleri()


        For i As Integer = 0 To allyilayorts.Count - 1
            TemplateYilDisc(50 * i)
        Next

        _toplamCizelge = 0
        For c As Integer = 0 To allyilayorts.Count - 1

            Dim cizelgeYil = allyilayorts(c).Yil
            Dim aylayListe = allortlist.Where(Function(x) x.Yil = cizelgeYil).Distinct(New topcompareryilay)

            SumTopData.itemtumsil()


            For k As UInteger = 0 To aylayListe.Count - 1

                Dim _k As UInteger : _k = k

                Dim arrssum As New ArrayList

                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    ' Sum over Decimal? skips empty fields and returns 0, not Nothing, when a
                    ' month has no value for the channel, so every monthly entry is a number.
                    Dim top = allortlist.Where(Function(x) x.Yilay = aylayListe(_k).Yilay).Sum(Function(x) KanalDegeri(x.Dizi(_s)))

                    If String.IsNullOrEmpty(top) Then
                        arrssum.Add("")
                    Else
                        arrssum.Add(top)
                    End If
                Next

                SumTopData.ItemEkle(arrssum, aylayListe(_k).Yilay, aylayListe(_k).Yil)

            Next

            Dim sumtoplamsatirlar = SumTopData.SumTop
            Dim toplamYil As Date = allyilayorts(c).Yil
            Dim itemsatirlar = From ilist In sumtoplamsatirlar
                        Where ilist.Yil = toplamYil Select ilist


            Dim arrsmax As New ArrayList
            Dim arrmaxtarih As New ArrayList

            If itemsatirlar.Count > 0 Then
                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    ' Because every monthly sum is a number, a plain descending order puts the
                    ' largest first.
                    Dim item = sumtoplamsatirlar.Where(Function(x) x.Yil = toplamYil).OrderByDescending(Function(x) x.Dizi(_s))
                    arrsmax.Add(item(0).Dizi(s))
                    arrmaxtarih.Add(item(0).Yilay.ToString("MM\/yyyy"))
                Next
            End If


            Dim arrs As New ArrayList
            Dim arrmintarihi As New ArrayList

            If itemsatirlar.Count > 0 Then
                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    Dim item = sumtoplamsatirlar.Where(Function(x) x.Yil = toplamYil).OrderBy(Function(x) x.Dizi(_s))
                    arrs.Add(item(0).Dizi(s))
                    arrmintarihi.Add(item(0).Yilay.ToString("MM\/yyyy"))
                Next
            End If

            Dim arrstop As New ArrayList
            Dim arrtop As New ArrayList


            If itemsatirlar.Count > 0 Then
                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    ' This adds up the year's monthly sums per channel: monthly sums of 10, 20 and
                    ' 5 give a total of 35, next to a maximum of 20 and a minimum of 5.
                    Dim topitem = sumtoplamsatirlar.Where(Function(x) x.Yil = toplamYil).Sum(Function(x) Convert.ToDecimal(x.Dizi(_s)))
                    If String.IsNullOrEmpty(topitem) Then
                        arrstop.Add("")
                    Else
                        arrstop.Add(topitem)
                        ' arrtop holds an empty label for each channel, since a year total has no
                        ' single month.
                        arrtop.Add("")
                    End If


                Next
            End If

            For b As UInteger = 0 To itemsatirlar.Count - 1

                YillikVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 9), itemsatirlar(b).Yilay, itemsatirlar(b).Dizi)

                If (b Mod 34) = 0 Then
                    YillikMinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 25), arrs, arrmintarihi)
                    YillikMinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 27), arrsmax, arrmaxtarih)
                    YillikMinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 29), arrstop, arrtop)
                End If

            Next

            _toplamCizelge = _toplamCizelge + 1

        Next


    End Sub

    ''' <summary>
    ''' Uses the same layout as the monthly average sheet, built from TOP and TOT rows. There is one
    ''' block per month, with readings from row 9, the minimum at row 44 and the maximum at row 47,
    ''' each with its time and date.
    ''' </summary>
    Private Sub AylikDischarge()


        Dim sayfaAdi As String = "Monthly Discharge" 'Excel Sayfa Adı

        Dim allortlist = AllTopData.AllTop

        Dim allyilayorts As IEnumerable(Of itemtop) = allortlist.Distinct(New topcompareryilay)
        'Bütün yılay değerlerini listele!
        Dim _toplamCizelge As UInteger

        Sheetisim(sayfaAdi)
        SayfaOzellikleri()


        For i As Integer = 0 To allyilayorts.Count - 1
            TemplateAyDisc(50 * i)
        Next

        _toplamCizelge = 0
        For c As Integer = 0 To allyilayorts.Count - 1
            Dim cizelgeYil = allyilayorts(c).Yilay
            Dim itemsatirlar = From ilist In allortlist
                       Where ilist.Yilay = cizelgeYil Select ilist


            Dim arrsmax As New ArrayList
            Dim arrmaxsaat As New ArrayList
            Dim arrmaxtarih As New ArrayList

            If itemsatirlar.Count > 0 Then
                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    Dim item = allortlist.Where(Function(x) x.Yilay = cizelgeYil).OrderBy(Function(x) TypeOf x.Dizi(_s) Is String).ThenByDescending(Function(x) x.Dizi(_s))
                    arrsmax.Add(item(0).Dizi(s))
                    arrmaxsaat.Add(item(0).Saat.ToString("hh\:mm"))
                    arrmaxtarih.Add(item(0).Tarih.ToString("dd\/MM\/yyyy"))
                Next
            End If


            Dim arrs As New ArrayList
            Dim arrsmin As New ArrayList
            Dim arrmintarihi As New ArrayList


            If itemsatirlar.Count > 0 Then
                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    Dim item = allortlist.Where(Function(x) x.Yilay = cizelgeYil).OrderBy(Function(x) TypeOf x.Dizi(_s) Is String).ThenBy(Function(x) x.Dizi(_s))
                    arrs.Add(item(0).Dizi(s))
                    arrsmin.Add(item(0).Saat.ToString("hh\:mm"))
                    arrmintarihi.Add(item(0).Tarih.ToString("dd\/MM\/yyyy"))
                Next
            End If

            For b As UInteger = 0 To itemsatirlar.Count - 1

                SaatlikVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 9), itemsatirlar(b).Tarih, itemsatirlar(b).Saat, itemsatirlar(b).Dizi)

                If (b Mod 34) = 0 Then
                    AylikMinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 44), arrs, arrsmin, arrmintarihi)
                    AylikMinMaxVeriyaz(((b Mod 34) + (_toplamCizelge * 50) + 47), arrsmax, arrmaxsaat, arrmaxtarih)
                End If
            Next

            _toplamCizelge = _toplamCizelge + 1

        Next


    End Sub
    ''' <summary>
    ''' Draws one chart per year and channel on the sheet named by XLS.XLS.AylikGrafik, plotting
    ''' every average row of the year by day. Templates and charts both step 50 rows in
    ''' year-then-channel order, so chart n lands on template n. With 3 channels, the second year's
    ''' first chart sits at row 150.
    ''' </summary>
    Private Sub GunlukGrafik()

        Dim allortlist = AllOrtData.AllOrt

        Dim allyilayorts As IEnumerable(Of itemort) = allortlist.Distinct(New ortcompareryil)

        Dim _toplamSigma As UInteger
        Dim _toplamCizelge As UInteger

        Sheetisim(XLS.XLS.AylikGrafik)
        SayfaOzellikleri()

        For a As Integer = 0 To allyilayorts.Count - 1
            ' kanalverileri.Count sets how many charts each year gets, and kanalverileri(w) is
            ' passed to each chart.
            For w As UInteger = 0 To kanalverileri.Count - 1
                TemplateGrafik(_toplamSigma)
                _toplamSigma = _toplamSigma + 50
            Next
        Next

        _toplamCizelge = 0
        For c As Integer = 0 To allyilayorts.Count - 1

            Dim _yila As Date = allyilayorts(c).Yil
            Dim itemsatirlar = From ilist In allortlist
                       Where ilist.Yil = _yila Select ilist

            For w As UInteger = 0 To kanalverileri.Count - 1

                Dim arrdate As New ArrayList
                Dim arrval As New ArrayList

                For s As UInteger = 0 To itemsatirlar.Count - 1
                    ' The date is formatted and parsed back, so only the day part reaches the
                    ' chart. An empty field draws no point.
                    If TypeOf itemsatirlar(s).Dizi(w) Is String Then Continue For
                    arrdate.Add(Date.Parse(itemsatirlar(s).Tarih.ToString("dd\/MM\/yyyy")))
                    arrval.Add(itemsatirlar(s).Dizi(w))
                Next

                ' The series are cleared before each load. The chart is then built at its block
                ' offset with 1 as the third argument, where YillikGrafik passes 2.
                GrafikSeriSil()
                GrafikYukle(arrdate, arrval)
                GrafikOlustur(_toplamCizelge * 50, kanalverileri(w), 1)
                _toplamCizelge = _toplamCizelge + 1

            Next

        Next

    End Sub
    ''' <summary>
    ''' Uses the same chart layout as GunlukGrafik, on the sheet named by XLS.XLS.YillikGrafik. Here
    ''' each point is a monthly mean, computed the same way as in YillikCizelgeler.
    ''' </summary>
    Private Sub YillikGrafik()

        Dim allortlist = AllOrtData.AllOrt

        Dim allyilayorts As IEnumerable(Of itemort) = allortlist.Distinct(New ortcompareryil)

        Dim _toplamSigma As UInteger
        Dim _toplamCizelge As UInteger


        Sheetisim(XLS.XLS.YillikGrafik)
        SayfaOzellikleri()

        For a As Integer = 0 To allyilayorts.Count - 1
            For w As UInteger = 0 To kanalverileri.Count - 1
                TemplateYilGrafik(_toplamSigma)
                _toplamSigma = _toplamSigma + 50
            Next
        Next

        _toplamCizelge = 0
        For c As Integer = 0 To allyilayorts.Count - 1

            Dim cizelgeYil = allyilayorts(c).Yil
            Dim aylayListe = allortlist.Where(Function(x) x.Yil = cizelgeYil).Distinct(New ortcompareryilay)

            ' The year's monthly means are recomputed here from the average rows, in the same way
            ' as in YillikCizelgeler.
            AveOrtData.itemtumsil()

            For k As UInteger = 0 To aylayListe.Count - 1

                Dim _k As UInteger : _k = k

                Dim arrs As New ArrayList

                For s As UInteger = 0 To allyilayorts(c).Dizi.Count - 1
                    Dim _s As UInteger : _s = s
                    Dim ort As Decimal? = allortlist.Where(Function(x) x.Yilay = aylayListe(_k).Yilay).Average(Function(x) KanalDegeri(x.Dizi(_s)))
                    If IsNothing(ort) Then
                        arrs.Add("")
                    Else
                        arrs.Add(ort)
                    End If

                Next

                AveOrtData.ItemEkle(arrs, aylayListe(_k).Yilay, aylayListe(_k).Yil)

            Next

            Dim avortalamasatirlar = AveOrtData.AveOrt
            Dim ortalamaYil As Date = allyilayorts(c).Yil
            Dim itemsatirlar = From ilist In avortalamasatirlar
                        Where ilist.Yil = ortalamaYil Select ilist


            For w As UInteger = 0 To kanalverileri.Count - 1

                Dim arrdate As New ArrayList
                Dim arrval As New ArrayList

                For s As UInteger = 0 To itemsatirlar.Count - 1
                    ' Parsing MM/yyyy back gives the first day of that month as the chart date.
                    ' A month without values draws no point.
                    If TypeOf itemsatirlar(s).Dizi(w) Is String Then Continue For
                    arrdate.Add(Date.Parse(itemsatirlar(s).Yilay.ToString("MM\/yyyy")))
                    arrval.Add(itemsatirlar(s).Dizi(w))
                Next

                GrafikSeriSil()
                GrafikYukle(arrdate, arrval)
                ' Each chart lands on the template block built for the same year and channel, one
                ' 50-row step per chart.
                GrafikOlustur(_toplamCizelge * 50, kanalverileri(w), 2)

                _toplamCizelge = _toplamCizelge + 1

            Next

        Next


    End Sub


End Module
