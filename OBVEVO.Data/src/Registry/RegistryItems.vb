Imports OBVEVO.Data.BO

''' <summary>
''' A line of the registry totals: the claimed sum (Sum), what was repaid of it (Cancel), the rest
''' and both shares in percent. A claim that was ended for the repaid amount (status Partly) counts
''' as repaid in full.
''' </summary>
Public Class BaseRegistryTotalItem

    ''' <summary>The status of a claim as the totals read it (CreditorClaim.status).</summary>
    Public Enum StatusType
        None = 0
        ''' <summary>Ended for what was repaid: only the repaid part is owed.</summary>
        Partly = 1
    End Enum

    Public Property Sum As Double
    Public Property Cancel As Double
    Public Property Percent As Double
    Public Property Rest As Double
    Public Property RestPercent As Double
    Public Property Status As StatusType

    ''' <summary>Sets the claimed and repaid sums with the rest and the percentages.</summary>
    Public Sub SetSums(ByVal sum As Double, ByVal cancel As Double)
        Me.Sum = sum
        Me.Cancel = cancel
        Me.Rest = sum - cancel
        CalculatePercent()
    End Sub

    ''' <summary>The repaid and the open share of Sum in percent (two decimals); without a sum all is open.</summary>
    Public Sub CalculatePercent()
        If Status = StatusType.Partly Then
            Percent = 100
        ElseIf Sum > 0 Then
            Rest = Sum - Cancel
            Percent = Math.Round(Cancel / Sum * 100, 2)
            RestPercent = Math.Round(Rest / Sum * 100, 2)
        Else
            Percent = 0
            RestPercent = 100
        End If
    End Sub

End Class

''' <summary>
''' A queue (or a part of a queue) of the registry totals: its number, the part (Include, 0 for the
''' whole queue), the part left out of its sum, its title, the creditors listed under it and its parts.
''' </summary>
Public Class QueueItem
    Inherits BaseRegistryTotalItem

    Public Property Number As Byte
    Public Property Include As Byte
    Public Property ExcludePart As Byte
    Public Property Name As String
    Public Property Claims As New List(Of ClaimItem)
    Public Property Parts As New List(Of PartItem)

    Public Sub New(ByVal number As Byte, ByVal include As Byte, ByVal excludePart As Byte, ByVal name As String)
        Me.Number = number
        Me.Include = include
        Me.ExcludePart = excludePart
        Me.Name = name
    End Sub

    ''' <summary>A new item of the same queue, part and title, without sums, creditors or parts.</summary>
    Public Function Clone() As QueueItem
        Return New QueueItem(Number, Include, ExcludePart, Name)
    End Function

    ''' <summary>A total line ("Итого:", "Всего:") with its sums.</summary>
    Public Shared Function CreateTotalItem(ByVal name As String, ByVal sum As Double, ByVal cancel As Double) As QueueItem
        Dim item As New QueueItem(0, 0, 0, name)
        item.SetSums(sum, cancel)
        Return item
    End Function

End Class

''' <summary>A part of a queue (for the queues 41-44 numbered 11, 21, 3x, 4x under queue 4).</summary>
Public Class PartItem
    Inherits BaseRegistryTotalItem

    Public Property Number As Byte

    Public Sub New(ByVal number As Byte)
        Me.Number = number
    End Sub

End Class

''' <summary>A creditor listed under a queue: the name, the INN and the dates of the repayments.</summary>
Public Class ClaimItem
    Inherits BaseRegistryTotalItem

    Public Property Name As String
    Public Property Inn As String = String.Empty
    Public Property Date_pawn As New List(Of Date)

    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub

    Public Sub New(ByVal name As String, ByVal inn As String)
        Me.Name = name
        Me.Inn = inn
    End Sub

End Class

''' <summary>The comment of the last repayment of a claim, as the registry prints it beside the claim.</summary>
Partial Public Class ManagerProcedureLastComment
    Public Property ClaimId As Guid
    Public Property HistoryId As Guid
    Public Property Comment As String
End Class

''' <summary>
''' The procedure the registry totals are taken for, with the display settings: whether the queues
''' out of the registry are shown (RegistryOff) and which queues list their creditors.
''' </summary>
Public Class RegistryTotalsArgs

    Public Property ManProcId As Guid
    Public Property ManagerId As Guid
    Public Property ProcedureId As Guid
    Public Property DeptorId As Guid
    ''' <summary>The queues counted out of the registry (4, 41-44, 50) are shown too.</summary>
    Public Property RegistryOff As Boolean
    Public ReadOnly Property AdvancedQueue1 As Boolean = True
    Public ReadOnly Property AdvancedQueue2 As Boolean = True
    Public ReadOnly Property AdvancedQueue3 As Boolean = True
    Public ReadOnly Property AdvancedQueue10 As Boolean = True

    ''' <summary>The procedure by its id; the manager, procedure type and debtor are read from it.</summary>
    Public Sub New(ByVal manProcId As Guid, ByVal transaction As IDbTransaction)
        Me.ManProcId = manProcId
        Dim row As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId, transaction).ManagerProcedure.FirstOrDefault()
        If row Is Nothing Then Return
        ManagerId = row.manager_id
        ProcedureId = row.procedure_id
        DeptorId = row.deptor_id
    End Sub

    ''' <summary>The procedure of this manager, type and debtor.</summary>
    Public Sub New(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid)
        Me.ManagerId = managerId
        Me.ProcedureId = procedureId
        Me.DeptorId = deptorId
        If managerId = Guid.Empty OrElse procedureId = Guid.Empty OrElse deptorId = Guid.Empty Then Return
        Dim row As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetById(managerId, procedureId, deptorId).ManagerProcedure.FirstOrDefault()
        If row IsNot Nothing Then ManProcId = row.manproc_id
    End Sub

    ''' <summary>
    ''' Which queues list their creditors (the settings AdvancedQueue1-4). For a developer the third
    ''' queue is queue 10 (setting 3) and its fourth queue is queue 3 (setting 4); otherwise queue 3
    ''' follows setting 3 and there is no queue 10.
    ''' </summary>
    Public Sub InitAdvancedQueue(ByVal queue1 As Boolean, ByVal queue2 As Boolean, ByVal queue3 As Boolean, ByVal queue4 As Boolean)
        _AdvancedQueue1 = queue1
        _AdvancedQueue2 = queue2
        If DeptorBO.IsBuilder(DeptorId) Then
            _AdvancedQueue3 = queue4
            _AdvancedQueue10 = queue3
        Else
            _AdvancedQueue3 = queue3
            _AdvancedQueue10 = False
        End If
    End Sub

End Class

''' <summary>
''' The five queues of the current (post-petition) claims as CreditorRegistry.queue stores them
''' (11 to 15), under the names the registry exports and reports give them.
''' </summary>
Public Enum QueueRegistryCur As Byte
    Q11th = 11
    Q12th = 12
    Q13th = 13
    Q14th = 14
    Q15th = 15
    FirstQueue = Q11th
    SecondQueue = Q12th
    ThirdQueue = Q13th
    FourthQueue = Q14th
    FifthQueue = Q15th
End Enum
