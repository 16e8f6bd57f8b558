' Holds a list of ConfigItem objects that can be reached by position or by name, and turns the
' whole list into a Base64 string and back. Name lookup scans the list in order, and the first
' entry whose Name matches wins. The string form is UTF-8 XML encoded as Base64, written by
' ToString and read back by Deserialize.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text


Namespace CreditorClaims
Public Class FlagItemCollection
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Used by ToString to log failures when the list is turned into a string.
    ''' </summary>
    Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ConfigItem))

    Default Public Property Item(ByVal index As Integer) As ConfigItem
        Get
            Return CType(MyBase.List(index), ConfigItem)
        End Get
        Set(ByVal Value As ConfigItem)
            MyBase.List(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Getting an item scans in order and returns the first entry with an equal Name, or Nothing if
    ''' none matches. Add allows duplicate names, and any later duplicate is never returned here.
    ''' </summary>
    Default Public Property Item(ByVal name As String) As ConfigItem
        Get
            For Each entry As ConfigItem In MyBase.List
                If entry.Name = name Then
                    Return entry
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal Value As ConfigItem)
            If Value Is Nothing Then Throw New NullReferenceException
            ' The setter matches on Value.Name, not on the name argument. It replaces the first
            ' match in place or appends. For example, with [A, B], setting a new B replaces index
            ' 1, and setting C appends at index 2.
            For i As Integer = 0 To MyBase.List.Count - 1
                If CType(Me.List(i), ConfigItem).Name = Value.Name Then
                    MyBase.List(i) = Value
                    Return
                End If
            Next
            MyBase.List.Add(Value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the new index and does no name check, so duplicates can enter here.
    ''' </summary>
    Public Function Add(ByVal item As ConfigItem) As Integer
        Return MyBase.List.Add(item)
    End Function

    Public Function IndexOf(ByVal item As ConfigItem) As Integer
        Return MyBase.List.IndexOf(item)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As ConfigItem)
        MyBase.List.Insert(index, item)
    End Sub

    Public Sub Remove(ByVal item As ConfigItem)
        MyBase.List.Remove(item)
    End Sub

    Public Function ContainsName(ByVal name As String) As Boolean
        For Each entry As ConfigItem In MyBase.List
            If entry.Name = name Then
                Return True
            End If
        Next
        Return False
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If Not TypeOf value Is ConfigItem Then
            Throw New ArgumentException("value must be of type FlagItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not TypeOf value Is ConfigItem Then
            Throw New ArgumentException("value must be of type FlagItem.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not TypeOf newValue Is ConfigItem Then
            Throw New ArgumentException("newValue must be of type FlagItem.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before inserts, sets and removes, so anything that is not a
    ''' ConfigItem is rejected before the list changes.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not TypeOf value Is ConfigItem Then
            Throw New ArgumentException("value must be of type FlagItem.")
        End If
    End Sub

    Public Overrides Function ToString() As String
        Try
            Dim serializer As New XmlSerializer(GetType(FlagItemCollection))
            Dim writer As New StringWriter()
            Try
                ' The writer is closed before its text is read; closing a StringWriter keeps the
                ' text it holds.
                serializer.Serialize(writer, Me)
            Finally
                writer.Close()
            End Try
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes(writer.ToString))
        Catch ex As Exception
            ' On failure the error is logged and Nothing is returned instead of a string.
            Log.Error("Error", ex)
        End Try
        Return Nothing
    End Function

    Public Shared Function Deserialize(ByVal data As String) As FlagItemCollection
        Try
            Dim serializer As New XmlSerializer(GetType(FlagItemCollection))
            Dim reader As New StringReader( _
                Encoding.UTF8.GetString(Convert.FromBase64String(data)))
            Try
                Return CType(serializer.Deserialize(reader), FlagItemCollection)
            Finally
                reader.Close()
            End Try
        Catch ex As Exception
            ' Bad Base64 or bad XML gives an empty collection without logging, so callers cannot
            ' tell invalid input from an empty list.
            Return New FlagItemCollection
        End Try
    End Function


End Class
End Namespace
