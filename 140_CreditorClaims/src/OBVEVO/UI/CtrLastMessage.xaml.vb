' Wraps message rows and a notification counter as bindable objects for a WPF message view.
' MessageObject copies its display values from a MessagesDS row once, in its constructor, so later
' changes to the row are not reflected. EmptyMessageObject uses the protected parameterless
' constructor to give a blank placeholder with default values. TopMessage holds a count and its
' matching caption, and raises change notifications for both whenever Count is assigned.
Imports OBVEVO.UI
Imports System.Windows.Controls
Imports System.ComponentModel
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
Public Class MessageObject
    Inherits NotifyPropertyChanged

    Private _messageRow As MessagesDS.MessagesRow
    Private _type As Data.DBCommon.MessageObjectType
    Private _readableType As String
    Private _dateCreated As String
    Private _title As String
    Private _isReaded As Boolean

    Public ReadOnly Property MessageRow() As MessagesDS.MessagesRow
        Get
            Return _messageRow
        End Get
    End Property
    Public ReadOnly Property Type() As Data.DBCommon.MessageObjectType
        Get
            Return _type
        End Get
    End Property
    Public ReadOnly Property ReadableType() As String
        Get
            Return _readableType
        End Get
    End Property
    Public ReadOnly Property DateCreated() As String
        Get
            Return _dateCreated
        End Get
    End Property
    Public ReadOnly Property Title() As String
        Get
            Return _title
        End Get
    End Property
    Public ReadOnly Property IsReaded() As Boolean
        Get
            Return _isReaded
        End Get
    End Property

    Protected Sub New()
    End Sub

    Public Sub New(ByVal row As MessagesDS.MessagesRow)
        _messageRow = row
        ' object_type is cast straight to the enum, and the enum value's description attribute
        ' supplies the readable type text.
        _type = CType(row.object_type, Data.DBCommon.MessageObjectType)
        _readableType = CodeAndDescriptionAttribute.GetDescription(_type)
        ' "F" is the full date and long time pattern of the current culture, so the stored text
        ' follows the user's regional settings.
        _dateCreated = row.date_created.ToString("F")
        _title = row.title
        _isReaded = row.is_readed
    End Sub
End Class

Public Class TopMessage
    Inherits NotifyPropertyChanged
    ''' <summary>
    ''' Count starts at zero and the caption stays at this fixed word until Count is first set to a
    ''' different value.
    ''' </summary>
    Private _text As String = "Уведомлений", _count As Int32

    Public Sub New()
    End Sub

    Public Property Count() As Int32
        Get
            Return _count
        End Get
        Set(ByVal Value As Int32)
            ' The caption is rebuilt only when the value actually changes, but both notifications
            ' fire on every assignment so bindings always refresh.
            If _count <> Value Then
                _count = Value
                _text = Data.DBCommon.GetWordMorpherByCount(Count, "Уведомление")
            End If
            OnPropertyChanged("Count")
            OnPropertyChanged("Text")
        End Set
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return _text
        End Get
    End Property

End Class

Public Class EmptyMessageObject
    Inherits MessageObject

    Public Sub New()
    End Sub

End Class

End Namespace
