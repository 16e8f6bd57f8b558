Imports System.Collections
Imports System.Xml.Serialization
Imports System.IO
Imports System.Configuration
Imports System.Xml

Namespace CreditorClaims
Public Class ProfileNotFoundException
    Inherits Exception
End Class

<Serializable()> _
Public Class ProfileSettingsList
    Inherits CollectionBase

#Region "Properties"

    ''' <summary>
    ''' Св-во доступа к элементу по индексу
    ''' </summary>
    ''' <param name="index">Индекс</param>
    ''' <returns>Профиль</returns>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal index As Integer) As ProfileSettings
        Get
            Return CType(List(index), ProfileSettings)
        End Get
        Set(ByVal value As ProfileSettings)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Св-во доступа к элементу по Фамилия Имя Отчество
    ''' </summary>
    ''' <param name="name">Фамилия Имя Отчество</param>
    ''' <returns>Профиль</returns>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal name As String) As ProfileSettings
        Get
            For Each Profile As ProfileSettings In List
                If Profile.RegistrarName = (name) Then
                    Return Profile
                End If
            Next
            Throw New ProfileNotFoundException
        End Get
        Set(ByVal value As ProfileSettings)
            'Ошибка!?
            If value Is Nothing Then
                Throw New NullReferenceException
            End If

            'Поиск элемента
            For i = 0 To List.Count - 1
                If CType(List(i), ProfileSettings).RegistrarName = value.RegistrarName Then
                    List(i) = value
                    Exit Property
                End If
            Next

            'Просто добавляем
            List.Add(value)
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Добавление нового профиля
    ''' </summary>
    ''' <param name="profile">Новый профиль</param>
    ''' <returns>Индекс добавленного элемента</returns>
    ''' <remarks></remarks>
    Public Function AddProfile(ByVal profile As ProfileSettings) As Integer
        Return List.Add(profile)
    End Function

    ''' <summary>
    '''  Поиск профиля по Ключу
    ''' </summary>
    ''' <param name="profile">Профиль</param>
    ''' <returns>Индекс найденного элемента</returns>
    ''' <remarks></remarks>
    Public Function IndexOfProfile(ByVal profile As ProfileSettings) As Integer
        Return List.IndexOf(profile)
    End Function

    ''' <summary>
    ''' Добавление нового профиля
    ''' </summary>
    ''' <param name="index">Индекс куда вставлять</param>
    ''' <param name="profile">Профиль</param>
    ''' <remarks></remarks>
    Public Sub InsertProfile(ByVal index As Integer, ByVal profile As ProfileSettings)
        List.Insert(index, profile)
    End Sub

    ''' <summary>
    ''' Удаление профиля
    ''' </summary>
    ''' <param name="profile">Профиль</param>
    ''' <remarks></remarks>
    Public Sub RemoveProfile(ByVal profile As ProfileSettings)
        List.Remove(profile)
    End Sub

    ''' <summary>
    ''' Проверка наличия элемента в словаре
    ''' </summary>
    ''' <param name="name">Ключ элемента</param>
    ''' <returns>Если True То строка найдена</returns>
    ''' <remarks></remarks>
    Public Function ContainsName(ByVal name As String) As Boolean
        For Each Profile As ProfileSettings In List
            If Profile.RegistrarName = (name) Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Function ContainsNameAndNumber(ByVal name As String, ByVal elrolorNumber As String) As Boolean

        For Each Profile As ProfileSettings In List
            If Profile.RegistrarName = (name) And Profile.ElrolorNumber = (elrolorNumber) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Переопределение базового события
    ''' </summary>
    ''' <param name="index">Индекс элемента</param>
    ''' <param name="value">Значение</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If Not TypeOf value Is ProfileSettings Then
            Throw New System.ArgumentException( _
                "value must be of type ManagerProperties.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Переопределение базового события
    ''' </summary>
    ''' <param name="index">Индекс элемента</param>
    ''' <param name="value">Значение</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not TypeOf value Is ProfileSettings Then
            Throw New System.ArgumentException( _
                "value must be of type ManagerProperties.", "value")
        End If
    End Sub

    ''' <summary>
    ''' Переопределение базового события
    ''' </summary>
    ''' <param name="index">Индекс элемента</param>
    ''' <param name="oldValue">Старое значение</param>
    ''' <param name="newValue">Новое значение</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not TypeOf newValue Is ProfileSettings Then
            Throw New System.ArgumentException( _
                "newValue must be of type ManagerProperties.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' Переопределение базового события
    ''' </summary>
    ''' <param name="value">Значение</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not TypeOf value Is ProfileSettings Then
            Throw New ArgumentException("value must be of type ManagerProperties.")
        End If
    End Sub


    ''' <summary>
    ''' Преобразование типа в строку
    ''' </summary>
    ''' <returns>Строка</returns>
    Public Overrides Function ToString() As String
        Try
            Dim lsw_Writer As New StringWriter
            Dim lxtw_Writer As New XmlTextWriter(lsw_Writer)

            lxtw_Writer.WriteStartElement("ms")

            For Each lpl_Profile As ProfileSettings In List
                lxtw_Writer.WriteElementString("mp", lpl_Profile.ToString)
            Next

            lxtw_Writer.WriteEndElement()
            lxtw_Writer.Close()
            Return lsw_Writer.ToString

        Catch ex As Exception
            AppInfo.ShowError(ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Преобразование строки в тип
    ''' </summary>
    ''' <param name="Value">Строка</param>
    ''' <returns>Тип</returns>
    Public Shared Function FromXml(ByVal Value As String) As ProfileSettingsList
        Try
            Dim lcol_Collection As New ProfileSettingsList
            Dim lxtr_Reader As New XmlTextReader(Value, XmlNodeType.Element, Nothing)

            lxtr_Reader.ReadStartElement("ms")

            Do
                Try
                    lcol_Collection.AddProfile(ProfileSettings.FromBase64(lxtr_Reader.ReadElementString("mp")))
                Catch ex As XmlException
                    Exit Do
                End Try
            Loop

            lxtr_Reader.ReadEndElement()
            lxtr_Reader.Close()

            Return lcol_Collection
        Catch ex As Exception
            'Если грохнулись на считывании файла, то пробрасываем исключение дальше
            If TypeOf ex Is ConfigurationErrorsException Then
                Throw ex
            End If

            Return New ProfileSettingsList
        End Try
    End Function

#End Region

End Class
End Namespace
