' Holds what the card list controller and form share: the debtor, procedure and process ids, the
' card under the cursor, the selected rows, and the card id last opened in the dialog. The
' properties are plain and do no checks. Callers set them, and the controller reads them through
' the view's State.
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports System.Guid

Namespace CreditorClaims
Public Class CardListState
    Inherits BaseState
    Private _currentCard As DebtorBankCardDS.DebtorBankCardRow
    Private _debtorId As Guid
    Private _procedureId As Guid
    Private _manProcId As Guid
    Private _currentCardId As Guid
    Private _selectedRows As IList

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        _currentCard = Nothing
        _debtorId = Empty
        _procedureId = Empty
        _manProcId = Empty
        _currentCardId = Empty
        ' Starts as an empty list so that SelectedRows.Count is 0 before any selection is made.
        ' EnabledCommand and the delete and block loops rely on this.
        _selectedRows = New ArrayList()
    End Sub

    Public ReadOnly Property ParentControl() As DebtorCardsForm
        Get
            Return CType(View, DebtorCardsForm)
        End Get
    End Property

#Region "Public Properties"

    ''' <summary>
    ''' May be Nothing. EnabledCommand tests it for Nothing before reading any card field.
    ''' </summary>
    Public Property CurrentCard() As DebtorBankCardDS.DebtorBankCardRow
        Get
            Return _currentCard
        End Get
        Set(ByVal Value As DebtorBankCardDS.DebtorBankCardRow)
            _currentCard = Value
        End Set
    End Property

    Public Property SelectedRows() As IList
        Get
            Return _selectedRows
        End Get
        Set(ByVal value As IList)
            _selectedRows = value
        End Set
    End Property

    Public Property DebtorID() As Guid
        Get
            Return _debtorId
        End Get
        Set(ByVal Value As Guid)
            _debtorId = Value
        End Set
    End Property

    Public Property ProcedureID() As Guid
        Get
            Return _procedureId
        End Get
        Set(ByVal Value As Guid)
            _procedureId = Value
        End Set
    End Property

    Public Property ManProcID() As Guid
        Get
            Return _manProcId
        End Get
        Set(ByVal Value As Guid)
            _manProcId = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by ShowCardDialog just before the card form opens. A value of Guid.Empty means a new
    ''' card is being added.
    ''' </summary>
    Public Property CurrentCardID() As Guid
        Get
            Return _currentCardId
        End Get
        Set(ByVal Value As Guid)
            _currentCardId = Value
        End Set
    End Property

#End Region
End Class
End Namespace
