' Defines small data holders for series of points. DateValueItem and NameValueItem pair a date or
' a name with a Double value, and DateValueSeries and NameValueSeries keep these items in typed
' lists built on CollectionBase. Changes made through CollectionBase's List pass through
' OnValidate and the On* overrides first. An object of another type, or Nothing, therefore raises
' ArgumentException before the list changes. MaxValue, MinValue and SumValue rescan the whole list
' on each call. CrossValue groups receipts, variable costs, fixed costs and a unit label.
Option Strict On
Option Explicit On 

''' <summary>
''' Единица значения
''' </summary>
''' <remarks>В реальности за некоторый интервал времени (месяц, год) могут быть несколько получаемых сумм. 
''' В общем случае нас интересует (ежемесячный) объём выставленных актов выполненных работ</remarks>
Public NotInheritable Class DateValueItem
    ''' <summary>
    ''' A parameterless instance is dated today at the moment it is created, with Value 0.
    ''' </summary>
    Public [Date] As Date = Date.Today
    Public Value As Double = 0

    Public Sub New()
    End Sub

    Public Sub New(ByVal ADate As Date, ByVal AValue As Double)
        Me.Date = ADate
        Me.Value = AValue
    End Sub


    ''' <summary>
    ''' Produces two lines of text. The date uses the current culture's short date pattern ("d").
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim Result As New Text.StringBuilder
        Result _
            .Append("Date: ").Append(Me.Date.ToString("d")).Append(ControlChars.NewLine) _
            .Append("Value:   ").Append(Me.Value)
        Return Result.ToString
    End Function
End Class

Public NotInheritable Class DateValueSeries
    Inherits CollectionBase
    ''' <summary>
    ''' Option Strict requires the CType from the untyped List entry. The hooks below reject entries
    ''' of any other type.
    ''' </summary>
    Public Default Property Item(ByVal index As Integer) As DateValueItem
        Get
            Return CType(List(index), DateValueItem)
        End Get
        Set(ByVal Value As DateValueItem)
            List(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Scans the list linearly. An empty series returns Double.MinValue, so callers must check
    ''' Count first. Example: the values 3, 7 and -2 give 7.
    ''' </summary>
    Public ReadOnly Property MaxValue() As Double
        Get
            Dim Result As Double = Double.MinValue
            Dim Item As DateValueItem
            For Each Item In List
                If Item.Value > Result Then
                    Result = Item.Value
                End If
            Next
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Mirrors MaxValue. An empty series returns Double.MaxValue.
    ''' </summary>
    Public ReadOnly Property MinValue() As Double
        Get
            Dim Result As Double = Double.MaxValue
            Dim Item As DateValueItem
            For Each Item In List
                If Item.Value < Result Then
                    Result = Item.Value
                End If
            Next
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Returns the index at which the item was stored, which equals the count before the add.
    ''' </summary>
    Public Function Add(ByVal item As DateValueItem) As Integer
        Return List.Add(item)
    End Function

    Public Function Add(ByVal ADate As Date, ByVal AValue As Double) As Integer
        Return List.Add(New DateValueItem(ADate, AValue))
    End Function

    Public Function IndexOf(ByVal value As DateValueItem) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As DateValueItem)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As DateValueItem)
        List.Remove(value)
    End Sub

    Public Sub SortByDate()
    End Sub

    ''' <summary>
    ''' TypeOf Nothing is False, so a Nothing item is rejected here as well as in OnValidate.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If Not (TypeOf value Is DateValueItem) Then
            Throw New ArgumentException("value must be of type DateValueItem.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Also blocks removing a value of the wrong type through the untyped IList interface.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not (TypeOf value Is DateValueItem) Then
            Throw New ArgumentException("value must be of type DateValueItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not (TypeOf newValue Is DateValueItem) Then
            Throw New ArgumentException("newValue must be of type DateValueItem.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before the insert, remove and set hooks, and those overrides
    ''' repeat the same type check.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not (TypeOf value Is DateValueItem) Then
            Throw New ArgumentException("value must be of type DateValueItem.")
        End If
    End Sub
End Class

''' <summary>
''' Единица значения
''' </summary>
Public NotInheritable Class NameValueItem
    ''' <summary>
    ''' Starts as String.Empty, so a default item prints an empty name.
    ''' </summary>
    Public Name As String = String.Empty
    Public Value As Double = 0

    Public Sub New()
    End Sub

    Public Sub New(ByVal AName As String, ByVal AValue As Double)
        Me.Name = AName
        Me.Value = AValue
    End Sub


    Public Overrides Function ToString() As String
        Dim Result As New Text.StringBuilder
        Result _
            .Append("Name: ").Append(Me.Name).Append(ControlChars.NewLine) _
            .Append("Value:   ").Append(Me.Value)
        Return Result.ToString
    End Function
End Class

Public NotInheritable Class NameValueSeries
    Inherits CollectionBase
#Region " Properties "

    Public Default Property Item(ByVal index As Integer) As NameValueItem
        Get
            Return CType(List(index), NameValueItem)
        End Get
        Set(ByVal Value As NameValueItem)
            List(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives the same empty-series results as DateValueSeries: Double.MinValue here and
    ''' Double.MaxValue for MinValue.
    ''' </summary>
    Public ReadOnly Property MaxValue() As Double
        Get
            Dim Result As Double = Double.MinValue
            Dim Item As NameValueItem
            For Each Item In List
                If Item.Value > Result Then
                    Result = Item.Value
                End If
            Next
            Return Result
        End Get
    End Property

    Public ReadOnly Property MinValue() As Double
        Get
            Dim Result As Double = Double.MaxValue
            Dim Item As NameValueItem
            For Each Item In List
                If Item.Value < Result Then
                    Result = Item.Value
                End If
            Next
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Adds the values in list order, and an empty series gives 0. Example: 1.5, 2.5 and -1 give 3.
    ''' </summary>
    Public ReadOnly Property SumValue() As Double
        Get
            Dim Result As Double = 0
            Dim Item As NameValueItem
            For Each Item In List
                Result += Item.Value
            Next
            Return Result
        End Get
    End Property
#End Region

    Public Function Add(ByVal item As NameValueItem) As Integer
        Return List.Add(item)
    End Function

    Public Function Add(ByVal AName As String, ByVal AValue As Double) As Integer
        Return List.Add(New NameValueItem(AName, AValue))
    End Function

    Public Function IndexOf(ByVal value As NameValueItem) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As NameValueItem)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As NameValueItem)
        List.Remove(value)
    End Sub

    Public Sub SortByName()
    End Sub

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If Not (TypeOf value Is NameValueItem) Then
            Throw New ArgumentException("value must be of type NameValueItem.", "value")
        End If
    End Sub
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not (TypeOf value Is NameValueItem) Then
            Throw New ArgumentException("value must be of type NameValueItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not (TypeOf newValue Is NameValueItem) Then
            Throw New ArgumentException("newValue must be of type NameValueItem.", "newValue")
        End If
    End Sub

    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not (TypeOf value Is NameValueItem) Then
            Throw New ArgumentException("value must be of type NameValueItem.")
        End If
    End Sub
End Class


''' <summary>
''' Кросс-продажа услуг
''' </summary>
Public Class CrossValue
    ''' <summary>
    ''' These field defaults are overwritten by the only constructor, which takes all four values.
    ''' </summary>
    Public Receipts As Double = 0
    Public VariableCost As Double = 0
    Public ConstantCost As Double = 0
    Public Unit As String = "руб."

    Public Sub New(ByVal Receipts As Double, ByVal VariableCost As Double, ByVal ConstantCost As Double, ByVal Unit As String)
        ' Me is needed because each parameter shares its field's name. Without it, each parameter
        ' would be assigned to itself and the fields would keep their defaults.
        Me.Receipts = Receipts
        Me.VariableCost = VariableCost
        Me.ConstantCost = ConstantCost
        Me.Unit = Unit
    End Sub

End Class
