' Holds an ordered list of ConfigItem objects and lets callers find them by position or by Name.
' ToString and FromBase64Xml form a round trip: the collection is serialized to XML, encoded as
' UTF-8 and then Base64, and decoded back the same way. The CollectionBase hooks reject any value
' that is not a ConfigItem, so every cast in the lookups succeeds.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text

Namespace ManagerProcedureForms
Public Class FlagItemCollection
    Inherits System.Collections.CollectionBase

    Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ConfigItem))

    ''' <summary>
    ''' Index access goes straight to the underlying list, so an out-of-range index throws.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As ConfigItem
        Get
            Return (CType(List(index), ConfigItem))
        End Get
        Set(ByVal Value As ConfigItem)
            List(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter scans in list order and returns the first item whose Name matches, or Nothing if
    ''' none does.
    ''' </summary>
    Default Public Property Item(ByVal name As String) As ConfigItem
        Get
            Dim EnumProcedure As IEnumerator
            EnumProcedure = List.GetEnumerator()
            While (EnumProcedure.MoveNext())
                If CType(EnumProcedure.Current, ConfigItem).Name = name Then
                    Return CType(EnumProcedure.Current, ConfigItem)
                End If
            End While
            Return Nothing
        End Get
        Set(ByVal Value As ConfigItem)
            ' Value.Name is read below, so a Nothing value is refused before the scan starts.
            If Value Is Nothing Then Throw New NullReferenceException

            ' Only the first item with the same Name is replaced, and it keeps its position; later
            ' duplicates added through Add stay unchanged.
            For i As Integer = 0 To List.Count - 1
                If CType(List(i), ConfigItem).Name = Value.Name Then
                    List(i) = Value
                    Exit Property
                End If
            Next
            ' If no item has that Name, the value is appended, so this setter works as an upsert.
            List.Add(Value)
        End Set
    End Property

    ''' <summary>
    ''' Add does not check names, so Add and the name setter can leave two items with the same Name.
    ''' </summary>
    Public Function Add(ByVal value As ConfigItem) As Integer
        Return (List.Add(value))
    End Function

    Public Function IndexOf(ByVal value As ConfigItem) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As ConfigItem)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As ConfigItem)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Uses the same first-match scan as the name getter, so it is True exactly when that getter
    ''' would return an item.
    ''' </summary>
    Public Function ContainsName(ByVal name As String) As Boolean
        Dim EnumProcedure As IEnumerator
        EnumProcedure = List.GetEnumerator()
        While (EnumProcedure.MoveNext())
            If CType(EnumProcedure.Current, ConfigItem).Name = name Then
                Return True
            End If
        End While
        Return False
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If Not (TypeOf value Is ConfigItem) Then
            Throw New ArgumentException("value must be of type FlagItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not (TypeOf value Is ConfigItem) Then
            Throw New ArgumentException("value must be of type FlagItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not (TypeOf newValue Is ConfigItem) Then
            Throw New ArgumentException("newValue must be of type FlagItem.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' TypeOf Nothing Is ConfigItem is False, so Nothing is rejected on every add, insert, set and
    ''' remove.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not (TypeOf value Is ConfigItem) Then
            Throw New ArgumentException("value must be of type FlagItem.")
        End If
    End Sub

    ''' <summary>
    ''' On any failure the error is logged and Nothing is returned, not an exception.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            Dim xmlSer As New XmlSerializer(GetType(FlagItemCollection))
            Dim writer As New StringWriter
            Try
                xmlSer.Serialize(writer, Me)
            Finally
                writer.Close()
            End Try
            ' Base64 keeps the XML as plain ASCII text, and FromBase64Xml reverses it.
            Return System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(writer.ToString))
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The steps are Base64 decode, then UTF-8 decode, then XML deserialize.
    ''' </summary>
    Public Shared Function FromBase64Xml(ByVal data As String) As FlagItemCollection
        Try
            Dim xmlSer As New XmlSerializer(GetType(FlagItemCollection))
            Dim rdr As New System.IO.StringReader(System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(data)))
            Try
                Return CType(xmlSer.Deserialize(rdr), FlagItemCollection)
            Finally
                rdr.Close()
            End Try
        Catch ex As Exception
            ' Bad Base64, bad XML, or a Nothing input all give an empty collection, so callers
            ' cannot tell a failure from empty data.
            Return New FlagItemCollection
        End Try
    End Function

End Class

End Namespace
