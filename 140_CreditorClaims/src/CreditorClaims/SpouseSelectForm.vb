' Lets the user pick one spouse of a debtor from the spouse list stored in the debtor's JSON
' record. On load, the debtor row is fetched by the procedure id given to the constructor, its
' "json" column is deserialized and each spouse's full name is listed in list order. List box
' positions therefore match the spouses list. SelectedSpouse stays Nothing until a row is chosen.
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports Newtonsoft.Json
Imports log4net

Namespace CreditorClaims
Public Class SpouseSelectForm

    Private LOG As ILog = LogManager.GetLogger(GetType(AuctionController))

    Private ReadOnly debtor_manproc_id As Guid

    'Супруги (список)
    Private spouses As List(Of Spouse) = New List(Of Spouse)

    'Выбранный в форме пользователем супруг
    Public SelectedSpouse As Spouse = Nothing

    Sub New(ByVal debtor_manproc_id As Guid)
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
        Me.debtor_manproc_id = debtor_manproc_id
    End Sub

    Private Sub FormSpouseSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Expects at least one row for the id, since Deptor(0) throws otherwise.
        Dim debtor_dep As DeptorDS.DeptorRow = DeptorBO.GetByManprocId(debtor_manproc_id, Nothing).Deptor(0)
        Dim debtorContainer As DebtorPhysicalModelToLoad = Nothing
        Try
            debtorContainer = JsonConvert.DeserializeObject(Of DebtorPhysicalModelToLoad)(GetDataField(debtor_dep, "json"))
            spouses = debtorContainer.spouses
        Catch ex As Exception
            LOG.Error("ошибка при получении списка супругов", ex)
        End Try

        For Each spouses_dep As Spouse In spouses
            lstSpouseList.Items.Add(String.Format("{0} {1} {2}", spouses_dep.LastName, spouses_dep.FirstName, spouses_dep.MiddleName).Trim)
        Next

        If (spouses.Count = 0) Then
            btnSelectSpouse.Enabled = False
        End If
    End Sub

    Private Shared Function GetDataField(deptorRow As DeptorDS.DeptorRow, propertyInfoText As String) As String
        ' A DBNull column yields an empty string.
        Return CStr(IIf(IsDBNull(deptorRow(propertyInfoText)), String.Empty, deptorRow(propertyInfoText)))
    End Function

    Private Sub btnSelectSpouse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectSpouse.Click
        If lstSpouseList.SelectedIndex <> -1 Then
            ' The list box index picks the spouse directly because items were added in the same
            ' order.
            SelectedSpouse = spouses.Item(lstSpouseList.SelectedIndex)
        End If
    End Sub

    Private Sub lstSpouseList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSpouseList.DoubleClick
        If lstSpouseList.SelectedIndex <> -1 Then
            SelectedSpouse = spouses.Item(lstSpouseList.SelectedIndex)
            ' Runs the button's click handler too, so both ways of choosing go through the same
            ' path.
            btnSelectSpouse.PerformClick()
        End If
    End Sub
End Class
End Namespace
