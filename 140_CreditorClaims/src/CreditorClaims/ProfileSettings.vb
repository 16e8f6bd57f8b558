Imports System.Collections
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Configuration

Namespace CreditorClaims
<Serializable()> _
Public Class ProfileSettings
    Inherits DictionaryBase

#Region "Properties"


    ''' <summary>
    ''' Св-во доступа номер договора
    ''' </summary>
    Public Property ContractNumber() As String
        Get
            Return CType(Dictionary.Item("_ON_"), String)
        End Get
        Set(ByVal value As String)
            Dictionary.Item("_ON_") = value
        End Set
    End Property

    ''' <summary>
    ''' Св-во доступа номер Эфир
    ''' </summary>
    Public Property ElrolorNumber() As String
        Get
            Return CType(Dictionary.Item("_EF_"), String)
        End Get
        Set(ByVal value As String)
            Dictionary.Item("_EF_") = value
        End Set
    End Property

    ''' <summary>
    ''' Св-во доступа имя
    ''' </summary>
    Public Property FirstName() As String
        Get
            Return CType(Dictionary.Item("_FN_"), String)
        End Get
        Set(ByVal value As String)
            Dictionary.Item("_FN_") = value
        End Set
    End Property

    ''' <summary>
    ''' Св-во доступа фамилия
    ''' </summary>
    Public Property LastName() As String
        Get
            Return CType(Dictionary.Item("_LN_"), String)
        End Get
        Set(ByVal value As String)
            Dictionary.Item("_LN_") = value
        End Set
    End Property

    ''' <summary>
    ''' Св-во доступа отчество
    ''' </summary>
    Public Property MiddleName() As String
        Get
            Return CType(Dictionary.Item("_MN_"), String)
        End Get
        Set(ByVal value As String)
            Dictionary.Item("_MN_") = value
        End Set
    End Property


    ''' <summary>
    ''' Св-во доступа фамилия имя отчество через пробел
    ''' </summary>
    Public ReadOnly Property RegistrarName() As String
        Get
            Return String.Format("{0} {1} {2}", LastName, FirstName, MiddleName)
        End Get
    End Property

    ''' <summary>
    ''' Св-во доступа дата активации
    ''' </summary>
    Public Property InitDate() As Date
        Get
            Dim lo_Value As Object = Dictionary.Item("_ID_")
            If lo_Value Is Nothing Then
                Return New Date(1900, 1, 1)
            End If
            Return CType(lo_Value, Date)
        End Get
        Set(ByVal value As Date)
            Dictionary.Item("_ID_") = value
        End Set
    End Property

    ''' <summary>
    ''' Св-во доступа максимальное количество созданных Должников
    ''' </summary>
    Public Property MaxDeptors() As Integer
        Get
            Dim lo_Value As Object = Dictionary.Item("_MD_")
            If lo_Value Is Nothing Then
                Return 0
            End If
            Return CType(lo_Value, Integer)
        End Get
        Set(ByVal value As Integer)
            Dictionary.Item("_MD_") = value
        End Set
    End Property

    ''' <summary>
    ''' Св-во доступа количество рабочих мест
    ''' </summary>
    Public Property TerminalCount() As Integer
        Get
            Dim lo_Value As Object = Dictionary.Item("_TC_")
            If lo_Value Is Nothing Then
                Return 0
            End If
            Return CType(lo_Value, Integer)
        End Get
        Set(ByVal value As Integer)
            Dictionary.Item("_TC_") = value
        End Set
    End Property

    ''' <summary>
    ''' Св-во доступа дата посл. обновления
    ''' </summary>
    Public Property KeyDate() As Date
        Get
            Dim lo_Value As Object = Dictionary.Item("_KD_")
            If lo_Value Is Nothing Then
                Return New Date(1900, 1, 1)
            End If
            Return CType(lo_Value, Date)
        End Get
        Set(ByVal value As Date)
            Dictionary.Item("_KD_") = value
        End Set
    End Property

    ''' <summary>
    ''' Св-во доступа код разработчика
    ''' </summary>
    Public Property DeveloperPackage() As String
        Get
            Return CType(Dictionary.Item("_DP_"), String)
        End Get
        Set(ByVal value As String)
            Dictionary.Item("_DP_") = value
        End Set
    End Property

    ''' <summary>
    ''' Уровень сохранения информации о компьютере в базу данных.
    ''' </summary>
    Public Property MachineInfoLevel() As Integer
        Get
            If Not Dictionary.Contains("_MIL_") Then
                Return 0
            End If
            Return CType(Dictionary.Item("_MIL_"), Integer)
        End Get
        Set(ByVal value As Integer)
            Dictionary.Item("_MIL_") = value
        End Set
    End Property

    ''' <summary>
    ''' Дата последнего обращения в сопровождение
    ''' </summary>
    Public Property SupportKeyDate() As Date
        Get
            Dim loValue As Object = Dictionary.Item("_SD_")
            If loValue Is Nothing Then
                Return New Date(1900, 1, 1)
            End If
            Return CType(loValue, Date)
        End Get
        Set(ByVal value As Date)
            Dictionary.Item("_SD_") = value
        End Set
    End Property

    Default Public Property Item(ByVal key As Object) As Object
        Get
            Return Dictionary.Item(key)
        End Get
        Set(ByVal value As Object)
            Dictionary.Item(key) = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Добавление новой записи в словарь
    ''' </summary>
    ''' <param name="key">Ключ</param>
    ''' <param name="value">Значение</param>
    ''' <remarks></remarks>
    Public Sub AddItem(ByVal key As Object, ByVal value As Object)
        Dictionary.Add(key, value)
    End Sub

    ''' <summary>
    ''' Удаление записи из словаря
    ''' </summary>
    ''' <param name="key">Ключ</param>
    ''' <remarks></remarks>
    Public Sub RemoveItem(ByVal key As Object)
        Dictionary.Remove(key)
    End Sub

    ''' <summary>
    ''' Проверка наличия записи в словаре
    ''' </summary>
    ''' <param name="key">Ключ</param>
    ''' <returns>Индикатор наличия записи</returns>
    ''' <remarks></remarks>
    Public Function ContainsKey(ByVal key As Object) As Boolean
        Return Dictionary.Contains(key)
    End Function

    ''' <summary>
    ''' Преобразование типа в строку
    ''' </summary>
    ''' <returns>Строка</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Try
            Dim ldic_Buf As DictionaryEntry
            Dim lal_ToSerialize As New ArrayList
            Dim lde_Enum As IDictionaryEnumerator = MyBase.Dictionary.GetEnumerator

            'Всех значения параметров в другой массив
            While lde_Enum.MoveNext
                ldic_Buf = CType(lde_Enum.Current, DictionaryEntry)
                lal_ToSerialize.Add(ldic_Buf.Key)
                lal_ToSerialize.Add(ldic_Buf.Value)
            End While

            'Сериализация массива
            Dim lxs_Serializer As New XmlSerializer(GetType(ArrayList))
            Dim swWriter As New StringWriter

            Try
                lxs_Serializer.Serialize(swWriter, lal_ToSerialize)
            Finally
                swWriter.Close()
            End Try

            'Преобразование сериализованного массива в строку в кодировке UTF8
            Dim byte_data As Byte()
            byte_data = Encoding.UTF8.GetBytes(swWriter.ToString)
            Dim lconvert_to_str As String = Convert.ToBase64String(byte_data)

            Return lconvert_to_str
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Преобразование строки в тип
    ''' </summary>
    ''' <param name="Value">Строка</param>
    ''' <returns>Тип</returns>
    ''' <remarks></remarks>
    Public Shared Function FromBase64(ByVal Value As String) As ProfileSettings
        Try
            'Преобразование строки в сериализованный массив в кодировке UTF8
            Dim byte_data As Byte() = Convert.FromBase64String(Value)
            Dim llst_ProfileStr As String = Encoding.UTF8.GetString(byte_data)

            'Десериализация массива
            Dim lxs_Serializer As New XmlSerializer(GetType(ArrayList))
            Dim lsr_Reader As New StringReader(llst_ProfileStr)
            Dim ldic_Dictionary As ArrayList

            Try
                ldic_Dictionary = CType(lxs_Serializer.Deserialize(lsr_Reader), ArrayList)
            Finally
                lsr_Reader.Close()
            End Try

            Dim lmp_Profile As New ProfileSettings

            'Раскладываем массив на параметры
            For li_Count = 0 To ldic_Dictionary.Count - 1 Step 2
                lmp_Profile.AddItem(ldic_Dictionary.Item(li_Count), ldic_Dictionary.Item(li_Count + 1))
            Next

            Return lmp_Profile
        Catch ex As Exception
            'Если грохнулись на считывании файла, то пробрасываем исключение дальше
            If TypeOf ex Is ConfigurationErrorsException Then
                Throw ex
            End If
            Return Nothing
        End Try
    End Function

#End Region

End Class
End Namespace
