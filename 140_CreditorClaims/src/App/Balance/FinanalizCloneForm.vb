' Clones one financial analysis under a new name. On load, the form reads the analysis to copy and
' shows its name as the source. It also suggests a target name that is numbered by how many
' analyses the other id already has. The button then clones it for the current user.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO.FA

Namespace App.Balance
Public Class FinanalizCloneForm
  Inherits System.Windows.Forms.Form

  Private _finanalizId As Guid
  Private _cloneId As Guid

  Sub New()
    MyBase.New()
    '
    'Required for Windows Form Designer support
    '
    InitializeComponent()
    OBVEVO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)

  End Sub

  ''' <summary>
  ''' cloneId is the analysis that gets copied; finanalizId is used only to count existing analyses.
  ''' </summary>
  Public Sub New(ByVal finanalizId As Guid, ByVal cloneId As Guid)
    Me.New()
    _finanalizId = finanalizId
    _cloneId = cloneId
  End Sub

  Protected _finanalizData As FinanalizDS

#Region "Controls Methods "
	Private Sub LoadView(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
	  _finanalizData = FinanalizBO.GetById(_cloneId)
	  Dim counter As Long = FinanalizBO.GetCount(_finanalizId)
	  If (counter > 0) Then
		' For example, a count of 2 appends " №3" to the designer's default target name.
		txtTo.Text = txtTo.Text + " №" + CStr(counter + 1)
	  End If
	  ' This assumes GetById returned at least one row; an unknown id makes Finanaliz(0) throw.
	  Dim finanalizRow As FinanalizDS.FinanalizRow = _finanalizData.Finanaliz(0)
	  Dim finanalizTable As FinanalizDS.FinanalizDataTable = _finanalizData.Finanaliz
	  txtFrom.Text = OBVEVO.Data.DBCommon.StringDBValue(finanalizRow, "name")
	End Sub

	Private Sub BuX_CloneFinanaliz_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClone.Click
	  ' The target name is taken exactly as the user left it in the text box.
	  FinanalizBO.Clone(_cloneId, txtTo.Text, CreditorClaims.WorkspaceState.CurrentUser.Id)
	End Sub

#End Region

End Class
End Namespace
