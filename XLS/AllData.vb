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
''' A store of one kind of row. TDepo is the store itself, so that each store holds its own list.
''' </summary>
Public Class itemdepo(Of TDepo, T As {itemslist, New})
    Protected Shared ReadOnly Liste As New List(Of T)

    Public Shared Sub ItemEkle(ByVal Tarih As Date, ByVal Saat As TimeSpan, ByVal Dizi As ArrayList, ByVal Yilay As Date, ByVal Yil As Date)
        Liste.Add(New T With {.Tarih = Tarih, .Saat = Saat, .Dizi = Dizi, .Yilay = Yilay, .Yil = Yil})
    End Sub

    Public Shared Sub itemtumsil()
        Liste.Clear()
    End Sub
End Class

''' <summary>
''' ANL and INS readings.
''' </summary>
Public Class AllData
    Inherits itemdepo(Of AllData, itemslist)
    Public Shared All As IList(Of itemslist) = Liste
End Class

''' <summary>
''' MIN rows.
''' </summary>
Public Class AllMinData
    Inherits itemdepo(Of AllMinData, itemmin)
    Public Shared AllMin As IList(Of itemmin) = Liste
End Class

''' <summary>
''' MAX rows.
''' </summary>
Public Class AllMaxData
    Inherits itemdepo(Of AllMaxData, itemmax)
    Public Shared AllMax As IList(Of itemmax) = Liste
End Class

''' <summary>
''' ORT and AVG daily averages.
''' </summary>
Public Class AllOrtData
    Inherits itemdepo(Of AllOrtData, itemort)
    Public Shared AllOrt As IList(Of itemort) = Liste
End Class

''' <summary>
''' TOP and TOT totals.
''' </summary>
Public Class AllTopData
    Inherits itemdepo(Of AllTopData, itemtop)
    Public Shared AllTop As IList(Of itemtop) = Liste
End Class

''' <summary>
''' One year's monthly means, one item per month.
''' </summary>
Public Class AveOrtData
    Inherits itemdepo(Of AveOrtData, itemort)
    Public Shared AveOrt As IList(Of itemort) = Liste

    Public Overloads Shared Sub ItemEkle(ByVal Dizi As ArrayList, ByVal Yilay As Date, ByVal Yil As Date)
        Liste.Add(New itemort With {.Dizi = Dizi, .Yilay = Yilay, .Yil = Yil})
    End Sub
End Class

''' <summary>
''' One year's monthly sums, one item per month.
''' </summary>
Public Class SumTopData
    Inherits itemdepo(Of SumTopData, itemtop)
    Public Shared SumTop As IList(Of itemtop) = Liste

    Public Overloads Shared Sub ItemEkle(ByVal Dizi As ArrayList, ByVal Yilay As Date, ByVal Yil As Date)
        Liste.Add(New itemtop With {.Dizi = Dizi, .Yilay = Yilay, .Yil = Yil})
    End Sub
End Class

''' <summary>
''' Items alike when their key date is the same, for Distinct.
''' </summary>
Public Class itemcomparer(Of T As itemslist)
    Implements IEqualityComparer(Of T)
    Private ReadOnly _anahtar As Func(Of T, Date)

    Public Sub New(ByVal anahtar As Func(Of T, Date))
        _anahtar = anahtar
    End Sub

    Public Overloads Function Equals(ByVal x As T, ByVal y As T) As Boolean Implements IEqualityComparer(Of T).Equals
        Return _anahtar(x) = _anahtar(y)
    End Function

    Public Overloads Function GetHashCode(ByVal obj As T) As Integer Implements IEqualityComparer(Of T).GetHashCode
        Return _anahtar(obj).GetHashCode()
    End Function
End Class

''' <summary>
''' Same Tarih: one item per day.
''' </summary>
Public Class allcomparer
    Inherits itemcomparer(Of itemslist)
    Public Sub New()
        MyBase.New(Function(x) x.Tarih)
    End Sub
End Class

''' <summary>
''' Same Yilay: one item per month.
''' </summary>
Public Class ortcompareryilay
    Inherits itemcomparer(Of itemort)
    Public Sub New()
        MyBase.New(Function(x) x.Yilay)
    End Sub
End Class

Public Class topcompareryilay
    Inherits itemcomparer(Of itemtop)
    Public Sub New()
        MyBase.New(Function(x) x.Yilay)
    End Sub
End Class

''' <summary>
''' Same Yil: one item per year.
''' </summary>
Public Class ortcompareryil
    Inherits itemcomparer(Of itemort)
    Public Sub New()
        MyBase.New(Function(x) x.Yil)
    End Sub
End Class

Public Class topcompareryil
    Inherits itemcomparer(Of itemtop)
    Public Sub New()
        MyBase.New(Function(x) x.Yil)
    End Sub
End Class
