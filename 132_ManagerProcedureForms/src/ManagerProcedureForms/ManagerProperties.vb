' Stores a registrar's settings as key/value pairs in a dictionary, encodes them as Base64 text,
' and keeps a list of such records that is written to and read from a small XML fragment. Each
' typed property of ManagerRecord reads and writes one fixed dictionary key, so the properties,
' the indexer and Add all share one store. ManagerRecord.ToString flattens the pairs into an
' ArrayList, serializes it with XmlSerializer and Base64-encodes the UTF-8 bytes; Deserialize
' reverses those steps. ManagerRecordCollection.ToString wraps each record's text in an "mp"
' element under an "ms" root, and FromXml reads that shape back, skipping records that fail to
' decode.
Imports System
Imports System.Xml
Imports System.Collections
Imports System.Xml.Serialization
Imports System.Text
Imports System.IO

Namespace ManagerProcedureForms
''' <summary> Свойства регистратора </summary>
<Serializable()> Public Class ManagerRecord
    Inherits DictionaryBase

#Region "constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Like the other string properties, the getter returns Nothing when the key was never set,
    ''' because the dictionary yields Nothing for a missing key and CType passes it through.
    ''' </summary>
    Public Property ContractNumber() As String
        Get
            Return CType(Me.Dictionary("_ON_"), String)
        End Get
        Set(ByVal Value As String)
            Me.Dictionary("_ON_") = Value
        End Set
    End Property
#End Region

#Region "Property Declarations"
    ''' <summary> Registrar ID in elrolor:server database </summary>
    Public Property ElrolorNumber() As String
        Get
            Return CType(Me.Dictionary("_EF_"), String)
        End Get
        Set(ByVal Value As String)
            Me.Dictionary("_EF_") = Value
        End Set
    End Property

    ''' <summary> Registrar first name </summary>
    Public Property FirstName() As String
        Get
            Return CType(Me.Dictionary("_FN_"), String)
        End Get
        Set(ByVal Value As String)
            Me.Dictionary("_FN_") = Value
        End Set
    End Property

    ''' <summary> Registrar last name </summary>
    Public Property LastName() As String
        Get
            Return CType(Me.Dictionary("_LN_"), String)
        End Get
        Set(ByVal Value As String)
            Me.Dictionary("_LN_") = Value
        End Set
    End Property

    ''' <summary> Registrar middle name </summary>
    Public Property MiddleName() As String
        Get
            Return CType(Me.Dictionary("_MN_"), String)
        End Get
        Set(ByVal Value As String)
            Me.Dictionary("_MN_") = Value
        End Set
    End Property
    ''' <summary> Registrar full name </summary>
    Public ReadOnly Property RegistrarName() As String
        Get
            ' Parts that are Nothing format as empty text, so only their spaces remain: LastName
            ' "Doe", FirstName "Jane" and no MiddleName give "Doe Jane " with a trailing space.
            ' The collection's name lookups compare this exact string, so spacing differences make
            ' two records distinct.
            Return String.Format("{0} {1} {2}", LastName, FirstName, MiddleName)
        End Get
    End Property

    ''' <summary> Registrar key initialization date </summary>
    Public Property InitDate() As Date
        Get
            ' A missing key yields Nothing, so the getter returns the date literal instead of
            ' converting Nothing; a stored value that is not a Date still makes CType throw.
            If Me.Dictionary("_ID_") Is Nothing Then Return #1/1/1900#
            Return CType(Me.Dictionary("_ID_"), DateTime)
        End Get
        Set(ByVal Value As Date)
            Me.Dictionary("_ID_") = Value
        End Set
    End Property

    ''' <summary> Registrar max debtors number limit </summary>
    Public Property MaxDeptors() As Integer
        Get
            If Me.Dictionary("_MD_") Is Nothing Then Return 0
            Return CType(Me.Dictionary("_MD_"), Integer)
        End Get
        Set(ByVal Value As Integer)
            Me.Dictionary("_MD_") = Value
        End Set
    End Property

    ''' <summary> Registrar terminals count </summary>
    Public Property TerminalCount() As Integer
        Get
            If Me.Dictionary("_TC_") Is Nothing Then Return 0
            Return CType(Me.Dictionary("_TC_"), Integer)
        End Get
        Set(ByVal Value As Integer)
            Me.Dictionary("_TC_") = Value
        End Set
    End Property

    ''' <summary> Registrar key creation date </summary>
    Public Property KeyDate() As Date
        Get
            If Me.Dictionary("_KD_") Is Nothing Then Return #1/1/1900#
            Return CType(Me.Dictionary("_KD_"), DateTime)
        End Get
        Set(ByVal Value As Date)
            Me.Dictionary("_KD_") = Value
        End Set
    End Property

    ''' <summary> Registrar developer package </summary>
    Public Property DeveloperPackage() As String
        Get
            Return CType(Me.Dictionary("_DP_"), String)
        End Get
        Set(ByVal Value As String)
            Me.Dictionary("_DP_") = Value
        End Set
    End Property

    ''' <summary> Registrar machine info level </summary>
    Public Property MachineInfoLevel() As Integer
        Get
            ' Unlike the other getters this tests for the key itself, so a key stored with Nothing
            ' passes the check and CType then turns Nothing into 0.
            If Not Me.Dictionary.Contains("_MIL_") Then Return 0
            Return CType(Me.Dictionary("_MIL_"), Integer)
        End Get
        Set(ByVal Value As Integer)
            Me.Dictionary("_MIL_") = Value
        End Set
    End Property

    Public Property SupportKeyDate() As Date
        Get
            If Me.Dictionary("_SD_") Is Nothing Then Return #1/1/1900#
            Return CType(Me.Dictionary("_SD_"), DateTime)
        End Get
        Set(ByVal Value As Date)
            Me.Dictionary("_SD_") = Value
        End Set
    End Property
#End Region

#Region "Indexer Implementation"
    ''' <summary>
    ''' Gives raw access to any key, including those used by the typed properties; assigning
    ''' overwrites an existing key, whereas Add throws when the key is already present.
    ''' </summary>
    Public Default Property Item(ByVal key As Object) As Object
        Get
            Return Me.Dictionary(key)
        End Get
        Set(ByVal Value As Object)
            Me.Dictionary(key) = Value
        End Set
    End Property
#End Region

#Region "List Implementation"
    Public Sub Add(ByVal key As Object, ByVal value As Object)
        ' The underlying Hashtable rejects a duplicate key with ArgumentException; inside
        ' Deserialize that exception turns the whole result into Nothing.
        Me.Dictionary.Add(key, value)
    End Sub

    Public Sub RemoveKey(ByVal key As Object)
        Me.Dictionary.Remove(key)
    End Sub

    Public Function ContainsKey(ByVal key As Object) As Boolean
        Return Me.Dictionary.Contains(key)
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' Pairs go into the list as alternating key and value items, so a record holding only
    ''' FirstName and MaxDeptors becomes a four-item list. Pair order follows Hashtable enumeration
    ''' and is not fixed, but each value always sits right after its key.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            ' создаём массив хранимых ключей и значений, чтобы в последствии десериализовать его
            Dim Properties As New ArrayList()

            Dim _entry As DictionaryEntry

            Dim myEnumerator As IDictionaryEnumerator = Me.Dictionary.GetEnumerator()
            Do While (myEnumerator.MoveNext())
                _entry = CType(myEnumerator.Current, DictionaryEntry)
                Properties.Add(_entry.Key)
                Properties.Add(_entry.Value)
            Loop

            ' сериализуем массив
            Dim serializerManagerProperties As New XmlSerializer(GetType(ArrayList))
            Dim sw As New StringWriter()
            Try
                serializerManagerProperties.Serialize(sw, Properties)
            Finally
                ' StringWriter keeps its text after Close, so reading sw.ToString() below still
                ' returns the serialized XML.
                sw.Close()
            End Try

            ' приводим к виду, пригодному для хранения в XML-файле
            Return System.Convert.ToBase64String(Encoding.UTF8.GetBytes(sw.ToString()))
        Catch ex As Exception
            ' Any failure, for example a stored value of a type XmlSerializer cannot write, gives
            ' an empty string instead of an exception.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing argument, bad Base64, XML that is not a serialized ArrayList,
    ''' an odd item count or a repeated key; only ConfigurationErrorsException reaches the caller.
    ''' </summary>
    Public Overloads Shared Function Deserialize(ByVal value As String) As ManagerRecord
        Try
            ' приводим значение к виду, пригодному для десериализации
            Dim xmlText As [String] = System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(value))

            ' десериализуем массив
            Dim serializerManagerProperties As New XmlSerializer(GetType(ArrayList))
            Dim rarcContent As StringReader = New StringReader(xmlText)
            Dim Properties As ArrayList
            Try
                Properties = CType(serializerManagerProperties.Deserialize(rarcContent), ArrayList)
            Finally
                rarcContent.Close()
            End Try

            ' преобразуем массив в свойство
            Dim ManagerProperties As New ManagerRecord
            ' Items are taken in pairs: items 0 and 1 become the first key and value, 2 and 3 the
            ' next. With five items the last step asks for item 5, which is out of range, so the
            ' call returns Nothing.
            For i As Integer = 0 To Properties.Count - 1 Step 2
                ManagerProperties.Add(Properties.Item(i), Properties.Item(i + 1))
            Next

            Return ManagerProperties
        Catch ex As Exception
            If TypeOf ex Is Configuration.ConfigurationErrorsException Then
                Throw ex
            Else
                Return Nothing
            End If
        End Try

    End Function
#End Region
End Class

''' <summary>
''' Thrown by the name indexer of ManagerRecordCollection when no record has the requested
''' RegistrarName.
''' </summary>
Public Class RecordNotFoundException
    Inherits Exception

    Public Sub New()
    End Sub
End Class

''' <summary> Collection of registrars and their properties </summary>
<Serializable()> Public Class ManagerRecordCollection
    Inherits CollectionBase

    Public Sub New()
    End Sub

#Region "Indexer Implementation"
    Public Default Property Item(ByVal index As Integer) As ManagerRecord
        Get
            Return CType(Me.List(index), ManagerRecord)
        End Get
        Set(ByVal Value As ManagerRecord)
            Me.List(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Lookup scans the list in order and returns the first record whose RegistrarName equals the
    ''' argument by plain string comparison.
    ''' </summary>
    Public Default Property Item(ByVal registrarName As String) As ManagerRecord
        Get
            For Each registrar As ManagerRecord In Me.List
                If registrar.RegistrarName = registrarName Then
                    Return registrar
                End If
            Next
            Throw New RecordNotFoundException
        End Get
        Set(ByVal Value As ManagerRecord)
            ' Assignment by name replaces the first record whose RegistrarName equals the new
            ' record's and otherwise appends it; the registrarName argument is not consulted.
            ' Nothing is refused first because its RegistrarName is read below.
            If Value Is Nothing Then Throw New NullReferenceException

            For i As Integer = 0 To Me.List.Count - 1 Step 1
                If CType(Me.List(i), ManagerRecord).RegistrarName = Value.RegistrarName Then
                    Me.List(i) = Value
                    Exit Property
                End If
            Next
            Me.List.Add(Value)
        End Set
    End Property
#End Region

#Region "List Implementation"
    ''' <summary>
    ''' Add does not compare names, so several records with the same RegistrarName can coexist,
    ''' unlike through the name indexer.
    ''' </summary>
    Public Function Add(ByVal record As ManagerRecord) As Integer
        Return Me.List.Add(record)
    End Function

    Public Function IndexOf(ByVal value As ManagerRecord) As Integer
        Return Me.List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As ManagerRecord)
        Me.List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As ManagerRecord)
        Me.List.Remove(value)
    End Sub

    ''' <summary>
    ''' Uses the same comparison as the name indexer, so it is True exactly when that getter would
    ''' return instead of throwing.
    ''' </summary>
    Public Function ContainsName(ByVal registrarName As String) As Boolean
        For Each registrar As ManagerRecord In Me.List
            If registrar.RegistrarName = registrarName Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function ContainsRecord(ByVal registrarName As String, ByVal elrolorNumber As String) As Boolean
        For Each registrar As ManagerRecord In Me.List
            ' Both the name and the elrolor number must match. Records with equal names but different
            ' numbers do not count.
            If registrar.RegistrarName = registrarName And registrar.ElrolorNumber = elrolorNumber Then
                Return True
            End If
        Next
        Return False
    End Function

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If Not TypeOf value Is ManagerRecord Then
            Throw New ArgumentException("value must be of type ManagerProperties.", "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not TypeOf value Is ManagerRecord Then
            Throw New ArgumentException("value must be of type ManagerProperties.", "value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not TypeOf newValue Is ManagerRecord Then
            Throw New ArgumentException("newValue must be of type ManagerProperties.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls OnValidate before the insert, set and remove hooks, so Nothing or any
    ''' other type is refused here before the list changes.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not TypeOf value Is ManagerRecord Then
            Throw New ArgumentException("value must be of type ManagerProperties.")
        End If
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Produces an "ms" element holding one "mp" element per record in list order; a record whose
    ''' ToString failed contributes an "mp" element with empty text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            Dim sw As New StringWriter
            Dim xmlWriter As New XmlTextWriter(sw)

            xmlWriter.WriteStartElement("ms")
            For Each registrar As ManagerRecord In Me.List
                xmlWriter.WriteElementString("mp", registrar.ToString)
            Next
            xmlWriter.WriteEndElement()

            xmlWriter.Close()

            Return sw.ToString()
        Catch ex As Exception
            AppInfo.ShowError(ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Reads the fragment written by ToString. The loop ends when ReadElementString throws
    ''' XmlException because the next node is not an "mp" element, normally the closing "ms" tag,
    ''' which ReadEndElement then consumes.
    ''' </summary>
    Public Overloads Shared Function FromXml(ByVal value As String) As ManagerRecordCollection
        Try
            Dim Registrars As New ManagerRecordCollection
            ' Passing XmlNodeType.Element with no parser context makes the reader treat the string
            ' as an XML fragment.
            Dim xmlReader As New XmlTextReader(value, XmlNodeType.Element, Nothing)
            xmlReader.ReadStartElement("ms")
            While True
                Try
                    ' A record that deserializes to Nothing is skipped, so the remaining
                    ' records are still loaded.
                    Dim record As ManagerRecord = ManagerRecord.Deserialize(xmlReader.ReadElementString("mp"))
                    If Not record Is Nothing Then Registrars.Add(record)
                Catch xmlEx As XmlException
                    Exit While
                End Try
            End While
            xmlReader.ReadEndElement()
            xmlReader.Close()
            Return Registrars
        Catch ex As Exception
            ' Any other error, such as a missing "ms" root, discards records already read and
            ' returns an empty collection.
            If TypeOf ex Is Configuration.ConfigurationErrorsException Then
                Throw ex
            Else
                Return New ManagerRecordCollection
            End If
        End Try
    End Function

#End Region

End Class
End Namespace
