''' <summary>
''' The stores ProcessFile fills and the sheet writers read. Like XLS, all state is Shared, so
''' there is one set of stores per process.
''' </summary>
Public Class itemslist
    Public Tarih As Date
    Public Saat As TimeSpan
    Public Dizi As ArrayList
    Public Yilay As Date
    Public Yil As Date
End Class

Public Class itemmin
    Inherits itemslist
End Class

Public Class itemmax
    Inherits itemslist
End Class

Public Class itemort
    Inherits itemslist
End Class

Public Class itemtop
    Inherits itemslist
End Class

''' <summary>
''' ANL and INS readings.
''' </summary>
Public Class AllData
    Public Shared All As IList(Of itemslist) = New List(Of itemslist)

    Public Shared Sub ItemEkle(ByVal Tarih As Date, ByVal Saat As TimeSpan, ByVal Dizi As ArrayList, ByVal Yilay As Date, ByVal Yil As Date)
        All.Add(New itemslist With {.Tarih = Tarih, .Saat = Saat, .Dizi = Dizi, .Yilay = Yilay, .Yil = Yil})
    End Sub

    Public Shared Sub itemtumsil()
        All.Clear()
    End Sub
End Class

''' <summary>
''' MIN rows.
''' </summary>
Public Class AllMinData
    Public Shared AllMin As IList(Of itemmin) = New List(Of itemmin)

    Public Shared Sub ItemEkle(ByVal Tarih As Date, ByVal Saat As TimeSpan, ByVal Dizi As ArrayList, ByVal Yilay As Date, ByVal Yil As Date)
        AllMin.Add(New itemmin With {.Tarih = Tarih, .Saat = Saat, .Dizi = Dizi, .Yilay = Yilay, .Yil = Yil})
    End Sub

    Public Shared Sub itemtumsil()
        AllMin.Clear()
    End Sub
End Class

''' <summary>
''' MAX rows.
''' </summary>
Public Class AllMaxData
    Public Shared AllMax As IList(Of itemmax) = New List(Of itemmax)

    Public Shared Sub ItemEkle(ByVal Tarih As Date, ByVal Saat As TimeSpan, ByVal Dizi As ArrayList, ByVal Yilay As Date, ByVal Yil As Date)
        AllMax.Add(New itemmax With {.Tarih = Tarih, .Saat = Saat, .Dizi = Dizi, .Yilay = Yilay, .Yil = Yil})
    End Sub

    Public Shared Sub itemtumsil()
        AllMax.Clear()
    End Sub
End Class

''' <summary>
''' ORT and AVG daily averages.
''' </summary>
Public Class AllOrtData
    Public Shared AllOrt As IList(Of itemort) = New List(Of itemort)

    Public Shared Sub ItemEkle(ByVal Tarih As Date, ByVal Saat As TimeSpan, ByVal Dizi As ArrayList, ByVal Yilay As Date, ByVal Yil As Date)
        AllOrt.Add(New itemort With {.Tarih = Tarih, .Saat = Saat, .Dizi = Dizi, .Yilay = Yilay, .Yil = Yil})
    End Sub

    Public Shared Sub itemtumsil()
        AllOrt.Clear()
    End Sub
End Class

''' <summary>
''' TOP and TOT totals.
''' </summary>
Public Class AllTopData
    Public Shared AllTop As IList(Of itemtop) = New List(Of itemtop)

    Public Shared Sub ItemEkle(ByVal Tarih As Date, ByVal Saat As TimeSpan, ByVal Dizi As ArrayList, ByVal Yilay As Date, ByVal Yil As Date)
        AllTop.Add(New itemtop With {.Tarih = Tarih, .Saat = Saat, .Dizi = Dizi, .Yilay = Yilay, .Yil = Yil})
    End Sub
End Class

''' <summary>
''' One year's monthly means, one item per month.
''' </summary>
Public Class AveOrtData
    Public Shared AveOrt As IList(Of itemort) = New List(Of itemort)

    Public Shared Sub ItemEkle(ByVal Dizi As ArrayList, ByVal Yilay As Date, ByVal Yil As Date)
        AveOrt.Add(New itemort With {.Dizi = Dizi, .Yilay = Yilay, .Yil = Yil})
    End Sub

    Public Shared Sub itemtumsil()
        AveOrt.Clear()
    End Sub
End Class

''' <summary>
''' One year's monthly sums, one item per month.
''' </summary>
Public Class SumTopData
    Public Shared SumTop As IList(Of itemtop) = New List(Of itemtop)

    Public Shared Sub ItemEkle(ByVal Dizi As ArrayList, ByVal Yilay As Date, ByVal Yil As Date)
        SumTop.Add(New itemtop With {.Dizi = Dizi, .Yilay = Yilay, .Yil = Yil})
    End Sub

    Public Shared Sub itemtumsil()
        SumTop.Clear()
    End Sub
End Class

''' <summary>
''' Same Tarih: one item per day.
''' </summary>
Public Class allcomparer
    Implements IEqualityComparer(Of itemslist)

    Public Overloads Function Equals(ByVal x As itemslist, ByVal y As itemslist) As Boolean Implements IEqualityComparer(Of itemslist).Equals
        Return x.Tarih = y.Tarih
    End Function

    Public Overloads Function GetHashCode(ByVal obj As itemslist) As Integer Implements IEqualityComparer(Of itemslist).GetHashCode
        Return obj.Tarih.GetHashCode()
    End Function
End Class

''' <summary>
''' Same Yilay: one item per month.
''' </summary>
Public Class ortcompareryilay
    Implements IEqualityComparer(Of itemort)

    Public Overloads Function Equals(ByVal x As itemort, ByVal y As itemort) As Boolean Implements IEqualityComparer(Of itemort).Equals
        Return x.Yilay = y.Yilay
    End Function

    Public Overloads Function GetHashCode(ByVal obj As itemort) As Integer Implements IEqualityComparer(Of itemort).GetHashCode
        Return obj.Yilay.GetHashCode()
    End Function
End Class

''' <summary>
''' Same Yil: one item per year.
''' </summary>
Public Class ortcompareryil
    Implements IEqualityComparer(Of itemort)

    Public Overloads Function Equals(ByVal x As itemort, ByVal y As itemort) As Boolean Implements IEqualityComparer(Of itemort).Equals
        Return x.Yil = y.Yil
    End Function

    Public Overloads Function GetHashCode(ByVal obj As itemort) As Integer Implements IEqualityComparer(Of itemort).GetHashCode
        Return obj.Yil.GetHashCode()
    End Function
End Class

Public Class topcompareryilay
    Implements IEqualityComparer(Of itemtop)

    Public Overloads Function Equals(ByVal x As itemtop, ByVal y As itemtop) As Boolean Implements IEqualityComparer(Of itemtop).Equals
        Return x.Yilay = y.Yilay
    End Function

    Public Overloads Function GetHashCode(ByVal obj As itemtop) As Integer Implements IEqualityComparer(Of itemtop).GetHashCode
        Return obj.Yilay.GetHashCode()
    End Function
End Class

Public Class topcompareryil
    Implements IEqualityComparer(Of itemtop)

    Public Overloads Function Equals(ByVal x As itemtop, ByVal y As itemtop) As Boolean Implements IEqualityComparer(Of itemtop).Equals
        Return x.Yil = y.Yil
    End Function

    Public Overloads Function GetHashCode(ByVal obj As itemtop) As Integer Implements IEqualityComparer(Of itemtop).GetHashCode
        Return obj.Yil.GetHashCode()
    End Function
End Class
