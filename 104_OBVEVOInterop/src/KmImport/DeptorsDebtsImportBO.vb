' Turns KM import items into receivables records for one procedure. The constructor loads the
' procedure's existing debts and the next debt number. Each item passed to AddKmItem is checked,
' and accepted items become rows in an in-memory DeptorsDebtDS. AddItems then writes those rows
' with one Create call and logs the totals. The logReport property must be set before any item is
' added, because Check and AddItems write through it.
Imports OBVEVO.Common
Imports GALRIRIX.KmImport
Imports System.Text
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common.Validation
Namespace OBVEVO.Interop.KmImport
Public Class DeptorsDebtsImportBO
    Inherits BaseKmImportBO

    Public Sub New(ByVal ManProcID As Guid)
        MyBase.New(ManProcID)
        ' Uses the override below: if the stored last number is 7, the first accepted item gets
        ' number 8.
        Me.m_ItemNumber = Me.LastItemNumber
        ' A snapshot taken once; Check matches names against this set only, not against rows
        ' already queued in m_NewItemKm.
        Me.m_ExistItemKm = DeptorDebtsBO.GetDeptors(ManProcID, False)
        Me.m_NewItemKm = New Data.DeptorsDebtDS()
    End Sub

    Public Overrides Sub AddItems()
        ' Create runs only when at least one row was accepted, but the summary lines are logged
        ' either way.
        If CType(Me.m_NewItemKm, Data.DeptorsDebtDS).DeptorsDebt.Count > 0 Then
            DeptorDebtsBO.Create(CType(Me.m_NewItemKm, Data.DeptorsDebtDS), Nothing)
        End If
        Me._logReport.WriteLogText("Обработано " + CountImport.ToString())
        Me._logReport.WriteLogText("из них с ошибками " + CountError.ToString())
        Me._logReport.WriteLogText("количество добавленых " + CType(Me.m_NewItemKm, Data.DeptorsDebtDS).DeptorsDebt.Count.ToString())

    End Sub

    Public Overrides Sub AddKmItem(ByVal KmItem As IKmItem)
        Me.AddKmItemDeptorsDebts(CType(KmItem, IKmItemDebtorDebt))
    End Sub

    Public Sub AddKmItemDeptorsDebts(ByVal DebtorDebtsItem As IKmItemDebtorDebt)
        ' Counts every item passed in, whether it is accepted or rejected.
        Me.CountImport = Me.CountImport + 1
        If Me.Check(DebtorDebtsItem) Then
            Dim MyDeptorsDebt As Data.DeptorsDebtDS.DeptorsDebtRow = DeptorDebtsBO.NewDeptorsDebtRow(CType(Me.m_NewItemKm, Data.DeptorsDebtDS))
            ' The counter goes up only for accepted rows, so three accepted items get consecutive
            ' numbers such as 8, 9 and 10, even if rejected items come between them.
            MyDeptorsDebt.DebtNumber = Me.m_ItemNumber
            MyDeptorsDebt.manproc_id = Me._ManProcID
            MyDeptorsDebt.DebitorName = DebtorDebtsItem.Name
            MyDeptorsDebt.DebitorAddress = DebtorDebtsItem.Adress
            MyDeptorsDebt.inn = DebtorDebtsItem.INN
            ' The balance is written through SetDbValue as its string form, converted to Double.
            SetDbValue(MyDeptorsDebt, "Summ", DebtorDebtsItem.PriceBalance.ToString(), DBTypeEnum.Double)
            MyDeptorsDebt.comment = DebtorDebtsItem.Comment
            MyDeptorsDebt.price_sold = 0
            MyDeptorsDebt.item_sold = False
            MyDeptorsDebt.DebtValue = 0
            MyDeptorsDebt.DebtStatus = 0
            CType(Me.m_NewItemKm, Data.DeptorsDebtDS).DeptorsDebt.Rows.Add(MyDeptorsDebt)
            Me.m_ItemNumber += 1
        End If
    End Sub

    ''' <summary>
    ''' Runs every check and adds each failure reason to one message, which is logged whether or not
    ''' the item is accepted. The "не добавлена, т.к." prefix is added only at the first failure:
    ''' for a named item with no address and a zero balance, the prefix is written at the address
    ''' check and the zero-balance reason follows it.
    ''' </summary>
    Public Function Check(ByVal DebtorDebtsItem As IKmItemDebtorDebt) As Boolean
        Dim msg As StringBuilder = New StringBuilder()
        Dim result As Boolean = True
        msg.Append("Дебиторская задолженность у дебитора ")
        If Not DebtorDebtsItem.InventoryNumber Is Nothing AndAlso DebtorDebtsItem.InventoryNumber.Length > 0 Then
            msg.AppendFormat("(код в спр. контрагентов {0}) ", DebtorDebtsItem.InventoryNumber)
        End If
        ' A missing name writes its own reason together with the prefix, so later failures append
        ' only their reasons.
        If IsNothing(DebtorDebtsItem.Name) OrElse DebtorDebtsItem.Name.Length = 0 Then
            msg.Append("не добавлена, т.к. у должника отсутствует название.")
            result = False
        Else
            msg.AppendFormat("'{0}' ", DebtorDebtsItem.Name)
        End If
        If IsNothing(DebtorDebtsItem.Adress) OrElse DebtorDebtsItem.Adress.Length = 0 Then
            If result = True Then
                msg.Append("не добавлена, т.к.")
            End If
            msg.Append(" не указан адрес должника.")
            result = False
        End If
        ' A negative balance and a zero balance are separate checks; a given balance can fail at
        ' most one of them.
        If DebtorDebtsItem.PriceBalance < 0 Then
            If result = True Then
                msg.Append("не добавлена, т.к.")
            End If
            msg.Append(" сумма задолженности меньше нуля.")
            result = False
        End If
        If DebtorDebtsItem.PriceBalance = 0 Then
            If result = True Then
                msg.Append("не добавлена, т.к.")
            End If
            msg.Append(" сумма задолженности не может ровняться нулю.")
            result = False
        End If
        ' The INN is optional and is validated only when it is present.
        If Not IsNothing(DebtorDebtsItem.INN) _
            AndAlso DebtorDebtsItem.INN.Length > 0 _
            AndAlso Not ValidationContext.ValidateINN(DebtorDebtsItem.INN) Then
            If result = True Then
                msg.Append("не добавлена, т.к.")
            End If
            msg.AppendFormat("ИНН должника {0}, задан неправильно.", DebtorDebtsItem.INN)
            result = False
        End If
        ' Runs only when all other checks passed, which guarantees Name is not empty; single
        ' quotes are doubled so the name stays a valid DataTable filter literal.
        If result = True AndAlso CType(Me.m_ExistItemKm, Data.DeptorsDebtDS).DeptorsDebt.Select(String.Format("DebitorName='{0}'", DebtorDebtsItem.Name.Replace("'", "''"))).Length > 0 Then
            msg.Append("не добавлена, т.к.")
            msg.Append("запись о дебиторской задолженности уже существует.")
            result = False
        End If
        If Not result Then
            Me.CountError = Me.CountError + 1
        End If
        Me._logReport.WriteLogText(msg.ToString())
        Return result
    End Function

    ''' <summary>
    ''' Replaces the base lookup, which used item list numbers, with the last receivables debt
    ''' number plus one.
    ''' </summary>
    Protected Overrides ReadOnly Property LastItemNumber() As Integer
        Get
            Return CInt(DeptorDebtsBO.GetLastNumber(Me._ManProcID, Nothing)) + 1
        End Get
    End Property

End Class
End Namespace
