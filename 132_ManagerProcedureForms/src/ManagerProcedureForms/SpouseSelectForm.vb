' Lets the user pick one spouse of the debtor tied to a procedure document. On load, the debtor is
' looked up by the document id, its spouses are listed by name, and the same records are mapped
' into a parallel spouse list. The button or a double-click copies the entry at the selected list
' index into SelectedSpouse.
Imports Morpher.Models.Declension
Imports log4net
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain

Namespace ManagerProcedureForms
Partial Public Class SpouseSelectForm

  Private _Log As ILog = LogManager.GetLogger(GetType(AuctionWorkflowController))

  ''' <summary>Идентификатор документа КАДминРСКС</summary>
  Private ReadOnly _TSonDoc As Guid
  ''' <summary>Список выбираемых супругов</summary>
  Private _TSpouseList As New List(Of DebtorFamily.Spouse.Spouse)
  ''' <summary>
  ''' Stays Nothing unless a list item is selected when confirming.
  ''' </summary>
  Public SelectedSpouse As DebtorFamily.Spouse.Spouse = Nothing


  Sub New(sonDoc As Guid)
    InitializeComponent()
    _TSonDoc = sonDoc
  End Sub

  Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    ' Takes the first debtor row found for the procedure id, so at least one row is expected.
    Dim debtor As OBVEVO.Data.DeptorDS.DeptorRow = OBVEVO.Data.BO.DeptorBO.GetByManprocId(_TSonDoc, Nothing).Deptor(0)
    Dim spouses = New GARTARO.Debtor.Main.DebtorFamily.Data.DebtorFamilyDAO(OBVEVO.Data.DB.g_Connection).GetSpousesByDebtorId(debtor.deptor_id, Nothing)
    For Each spouseModel As DebtorFamily.DebtorFamilyModel In spouses
      ' Trim drops the trailing space when the middle name is empty: "Smith", "Anna", "" gives
      ' "Smith Anna".
      lstSpouseList.Items.Add(String.Format("{0} {1} {2}", spouseModel.Lastname, spouseModel.Firstname, spouseModel.Middlename).Trim())
    Next
    ' The selection handlers index this list by list-box position, so it must match the list box's
    ' count and order.
    _TSpouseList = New GARTARO.Debtor.Main.DebtorFamily.Helpers.SpouseAdapter(debtor.deptor_id).MapToSpouseList(spouses)
    If (_TSpouseList.Count = 0) Then
      btnSelectSpouse.Enabled = False
    End If
  End Sub

  Private Shared Function GetToEndDeclension(borrower As DeptorDS.DeptorRow, declensionCaseField As String) As String
    ' A DBNull field gives an empty string; any other value is cast to String.
    Return CType(IIf(IsDBNull(borrower(declensionCaseField)), String.Empty, borrower(declensionCaseField)), String)
  End Function

  Private Sub btnSelectSpouse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelectSpouse.Click
    If (lstSpouseList.SelectedIndex <> -1) Then
      SelectedSpouse = _TSpouseList(lstSpouseList.SelectedIndex)
    End If
  End Sub

  Private Sub lstSpouseList_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstSpouseList.DoubleClick
    If (lstSpouseList.SelectedIndex <> -1) Then
      SelectedSpouse = _TSpouseList(lstSpouseList.SelectedIndex)
      ' Re-runs the button handler, which assigns the same spouse again.
      btnSelectSpouse.PerformClick()
    End If
  End Sub

End Class
End Namespace
