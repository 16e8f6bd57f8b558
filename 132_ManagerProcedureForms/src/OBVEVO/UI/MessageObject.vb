' Wraps database message rows and a notification counter as bindable view objects. MessageObject
' copies the displayed fields from a MessagesRow once, in its constructor. It turns the numeric
' object type into a MessageObjectType and a readable description, and turns the creation date
' into text. TopMessage keeps a count and the caption that goes with it. EmptyMessageObject uses
' the protected constructor, so all its fields keep their default values.
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon

Namespace OBVEVO.UI
    Public Class MessageObject
        Inherits NotifyPropertyChanged

        Private _messageRow As MessagesDS.MessagesRow

        Public ReadOnly Property MessageRow As MessagesDS.MessagesRow
            Get
                Return _messageRow
            End Get
        End Property


        Private _type As DBCommon.MessageObjectType

        Public ReadOnly Property Type() As DBCommon.MessageObjectType
            Get
                Return _type
            End Get
        End Property

        Private _readableType As String

        Public ReadOnly Property ReadableType As String
            Get
                Return _readableType
            End Get
        End Property

        Private _dateCreated As String

        Public ReadOnly Property DateCreated As String
            Get
                Return _dateCreated
            End Get
        End Property

        Private _title As String

        Public ReadOnly Property Title As String
            Get
                Return _title
            End Get
        End Property

        Private _isReaded As Boolean

        Public ReadOnly Property IsReaded As Boolean
            Get
                Return _isReaded
            End Get
        End Property

        ''' <summary>
        ''' Leaves every field at its default (Nothing or False), and only subclasses such as
        ''' EmptyMessageObject can call it.
        ''' </summary>
        Protected Sub New()
        End Sub

        Public Sub New(ByVal row As MessagesDS.MessagesRow)
            _messageRow = row
            _type = CType(_messageRow.object_type, MessageObjectType)
            _readableType = Common.CS.DataMap.CodeAndDescriptionAttribute.GetDescription(_type)
            ' The "F" pattern gives the full long date and long time pattern of the current
            ' culture.
            _dateCreated = row.date_created.ToString("F")
            _title = row.title
            _isReaded = row.is_readed
        End Sub
    End Class

    Public Class TopMessage
        Inherits NotifyPropertyChanged

        Private _text As String = "Уведомлений"
        Private _count As Integer

        Public Property Count As Integer
            Get
                Return _count
            End Get
            Set(ByVal value As Integer)
                ' Text is recomputed only when the count changes, so setting zero on a new
                ' instance keeps the initial caption; both notices are raised even when nothing
                ' changed.
                If _count <> value Then
                    _count = value

                    _text = GetWordMorpherByCount(Me.Count, "Уведомление")
                End If

                OnPropertyChanged("Count")
                OnPropertyChanged("Text")
            End Set
        End Property

        Public ReadOnly Property Text As String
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
