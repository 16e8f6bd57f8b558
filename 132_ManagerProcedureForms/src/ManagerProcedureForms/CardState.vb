' Holds the per-form context that BankCardController reads and updates: the debtor, the two
' procedure ids, the current card and the grid's selected rows. It has no logic of its own. Every
' value starts empty (Guid.Empty, Nothing or an empty list) until it is set.
Imports OBVEVO.UIBase
Imports OBVEVO.Data.DebtorBankCardDS

Namespace ManagerProcedureForms
    ''' <summary>
    ''' Класс состояний банковской карты
    ''' </summary>
    Public Class CardState
        Inherits BaseState

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

        ''' <summary>
        ''' Same cast as the controller's ParentControl, so the view must be a DebtorCardsForm.
        ''' </summary>
        Public ReadOnly Property ParentControl() As DebtorCardsForm
            Get
                Return CType(View, DebtorCardsForm)
            End Get
        End Property

        ''' <summary>
        ''' Текущая карта
        ''' </summary>
        Dim _currentCard As DebtorBankCardRow = Nothing
        Public Property CurrentCard() As DebtorBankCardRow
            Get
                Return _currentCard
            End Get
            Set(ByVal value As DebtorBankCardRow)
                _currentCard = value
            End Set
        End Property
        ''' <summary>
        ''' Выделенные строки
        ''' </summary>
        Dim _selectedRows As System.Collections.IList = New ArrayList()
        ''' <summary>
        ''' Starts as an empty ArrayList, so Count is 0 before any selection. The controller reads
        ''' Count without a null check, so assigning Nothing makes its command checks throw.
        ''' </summary>
        Public Property SelectedRows() As System.Collections.IList
            Get
                Return (_selectedRows)
            End Get
            Set(ByVal value As System.Collections.IList)
                _selectedRows = (value)
            End Set
        End Property
        Dim _debtorId As Guid = Guid.Empty
        ''' <summary>
        ''' ID Должника
        ''' </summary>
        Public Property DebtorID() As Guid
            Get
                Return _debtorId
            End Get
            Set(ByVal value As Guid)
                _debtorId = value
            End Set
        End Property
        ''' <summary>
        ''' Id Процедуры
        ''' </summary>
        Dim _procedureId As Guid = Guid.Empty
        ''' <summary>
        ''' Used by the controller to find the procedure type and the transfer certificate's action
        ''' document.
        ''' </summary>
        Public Property ProcedureID() As Guid
            Get
                Return _procedureId
            End Get
            Set(ByVal value As Guid)
                _procedureId = value
            End Set
        End Property

        Dim _manProcId As Guid = Guid.Empty
        ''' <summary>
        ''' Used for permission lookups, the card dialog and action logging, separately from
        ''' ProcedureID.
        ''' </summary>
        Public Property ManProcID() As Guid
            Get
                Return _manProcId
            End Get
            Set(ByVal value As Guid)
                _manProcId = value
            End Set
        End Property

        Dim _currentCardId As Guid = Guid.Empty
        ''' <summary>
        ''' Set by OpenCardDialog to the card being opened, or to Guid.Empty for a new card.
        ''' </summary>
        Public Property CurrentCardID() As Guid
            Get
                Return _currentCardId
            End Get
            Set(ByVal value As Guid)
                _currentCardId = value
            End Set
        End Property

    End Class
End Namespace
