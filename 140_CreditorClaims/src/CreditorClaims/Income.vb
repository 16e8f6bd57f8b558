' Models an account group for change-notifying data binding. Each AccountGroup2 setter stores its
' value and raises PropertyChanged with its own property name, and the group holds a list of
' DebtorAccountEntry rows. Entries are plain auto-properties without notifications, and adding to
' or removing from the list raises nothing; only assigning a new list does.
Imports System.ComponentModel

Namespace CreditorClaims
Public Class AccountGroup2
    Implements INotifyPropertyChanged

    Private _accountGroupName As String
    Private _mainAccount As String
    Private _procedureBeginDate As Date
    Private _beginningSaldo As Decimal
    Private _debtorAccounts As List(Of DebtorAccountEntry)

    Public Sub New()
        ' Goes through the property setter, so it tries to raise PropertyChanged, but no handler
        ' can be attached yet. The list starts empty rather than Nothing.
        DebtorAccounts = New List(Of DebtorAccountEntry)
    End Sub

    Public Property AccountGroupName As String
        Get
            Return _accountGroupName
        End Get
        Set(value As String)
            _accountGroupName = value
            NotifyPropertyChanged("AccountGroupName")
        End Set
    End Property

    Public Property MainAccount As String
        Get
            Return _mainAccount
        End Get
        Set(value As String)
            _mainAccount = value
            NotifyPropertyChanged("MainAccount")
        End Set
    End Property

    Public Property ProcedureBeginDate As Date
        Get
            Return _procedureBeginDate
        End Get
        Set(value As Date)
            _procedureBeginDate = value
            NotifyPropertyChanged("ProcedureBeginDate")
        End Set
    End Property

    Public Property BeginningSaldo As Decimal
        Get
            Return _beginningSaldo
        End Get
        Set(value As Decimal)
            _beginningSaldo = value
            NotifyPropertyChanged("BeginningSaldo")
        End Set
    End Property

    Public Property DebtorAccounts As List(Of DebtorAccountEntry)
        Get
            Return _debtorAccounts
        End Get
        Set(value As List(Of DebtorAccountEntry))
            _debtorAccounts = value
            NotifyPropertyChanged("DebtorAccounts")
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' An empty name in PropertyChangedEventArgs conventionally signals that all properties
    ''' changed.
    ''' </summary>
    Private Sub NotifyPropertyChanged(Optional ByVal propertyName As String = "")
        ' PropertyChangedEvent is the hidden delegate field VB generates for the event, and it is
        ' Nothing while no handler is attached.
        If PropertyChangedEvent IsNot Nothing Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub

End Class

Public Class DebtorAccountEntry

    Public Property BankName As String
    Public Property DebtorAccount As String
    Public Property Summ As Decimal
    ''' <summary>
    ''' Nullable, so an entry may carry no opening date.
    ''' </summary>
    Public Property DateOpen As Date?
    Public Property Note As String
End Class
End Namespace
