' Creates or edits one account group together with its opening-balance transaction. The load
' handler either builds a new dataset with one account row and one transaction row, or loads an
' existing group by id. FillControls then copies both rows into the controls. Every change to the
' name, date or amount reruns ValidateForm to enable or disable OK. On OK, the steps run in this
' order against the m_AccountDS held since load: the Enterprise permission check, writing the
' fields back, saving, applying the report flag to linked transactions, and sending a statistic
' for new groups.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports Interop.Datamart
Imports OBVEVO.Analytics
Imports GARTARO.Common.CS

Namespace CreditorClaims
	Public Class AccountGroupForm2

		Public Sub New()
			MyBase.New()

			Me.InitializeComponent()

			GoogleAnalytics.Instance().SendScreen(Text)
		End Sub

#Region " Fields "

		''' <summary>
		''' Guid.Empty means the form creates a new group. Any other value is the id of the group to
		''' load and update.
		''' </summary>
		Private m_DOfficeDealsId As Guid = Guid.Empty
		Private m_ManProcId As Guid = Guid.Empty
		Private m_AccountDS As AccountDS

		''' <summary>
		''' Set only in Enterprise mode, from the procedure id, and passed to both permission checks
		''' on OK.
		''' </summary>
		Private ReadOnly mobjSendToEfrsbProjectGroup As GARTARO.Domain.ProjectGroup


#End Region

#Region " Constructors "

		Public Sub New(ByVal accountId As Guid, ByVal manProcId As Guid)
			Me.New()
			Me.m_ManProcId = manProcId
			Me.m_DOfficeDealsId = accountId

			If OBVEVO.Common.Common.g_IsEnterprise Then
				mobjSendToEfrsbProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(m_ManProcId)
			End If
		End Sub

#End Region

		'+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

		' ЗАГРУЗКА ФОРМЫ
		Private Sub AccountGroupForm2_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
			Try
				' New group: the account row is given the procedure id, and it is included in the
				' report by default.
				If m_DOfficeDealsId = Guid.Empty Then
					Me.Text += Chr(151) & " новый"
					Me.m_AccountDS = New AccountDS
					Dim objAccountRow As AccountDS.AccountRow = BO.AccountBO.NewAccountRow(Me.m_AccountDS)
					Dim objAccount As AccountDS.AccountDataTable = m_AccountDS.Account
					objAccountRow.manproc_id = Me.m_ManProcId
					objAccountRow.inreport = True
					m_AccountDS.Account.AddAccountRow(objAccountRow)

					' The opening balance is held as a transaction row of type 5, linked to the
					' new account and dated today with a zero amount. This gives FillControls and
					' OK an AccountTransaction(0) to read in the new case.
					Dim accountStartBallance As AccountDS.AccountTransactionRow = BO.AccountTransactionBO.NewAccountTransactionRow(Me.m_AccountDS)
					Dim transactions As AccountDS.AccountTransactionDataTable = m_AccountDS.AccountTransaction
					accountStartBallance.account_id = objAccountRow.account_id
					accountStartBallance.transaction_type = 5
					accountStartBallance.transaction_date = Date.Now.Date
					accountStartBallance.payment_date = Date.Now.Date
					accountStartBallance.amount = 0
					m_AccountDS.AccountTransaction.AddAccountTransactionRow(accountStartBallance)
				Else
					m_AccountDS = BO.AccountBO.GetById(m_DOfficeDealsId)
					If m_AccountDS.Account.Count > 0 Then
						' The name is locked when the stored group value is a member of
						' AccountingGroupsEnum. A null or unlisted value leaves it editable.
						If m_AccountDS.Account(0).Isaccount_groupNull = False Then
							If [Enum].IsDefined(GetType(GARTARO.Domain.AccountingGroupsEnum), m_AccountDS.Account(0).account_group) Then
								txtName.Enabled = False
							End If
						End If
						Me.Text += Chr(151) & " " & m_AccountDS.Account(0).account_name

					Else
						' No row for the id, so the form warns and closes before any control is
						' filled.
						Alert.Warning(Me, "Учётная группа не найдена")
						Me.Close()
						Exit Sub
					End If
				End If
				FillControls()
				' Sets the initial OK state from the filled values, because TextChanged alone may
				' not reflect them yet.
				btnOk.Enabled = ValidateForm()
			Catch ex As Exception
				Alert.ShowErrorBox(ex)
				Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			End Try
		End Sub

		' ЗАПОЛНЕНИЕ КОНТРОЛОВ
		Private Sub FillControls()
			Dim accountRow As AccountDS.AccountRow = Me.m_AccountDS.Account(0)
			Dim obj As AccountDS.AccountDataTable = Me.m_AccountDS.Account
			txtName.Text = DBCommon.StringDBValue(accountRow, "account_name", DBTypeEnum.String)
			txtNotes.Text = DBCommon.StringDBValue(accountRow, "notes", DBTypeEnum.String)
			cbInReport.Checked = DBCommon.BoolDBValue(accountRow, "inreport")

			' The first transaction row is treated as the opening balance, both here and on OK.
			Dim accountStartBallanceRow As AccountDS.AccountTransactionRow = Me.m_AccountDS.AccountTransaction(0)
			Dim transactionObj As AccountDS.AccountTransactionDataTable = Me.m_AccountDS.AccountTransaction
			mtbOpeningDate.Text = DBCommon.StringDBValue(accountStartBallanceRow, "transaction_date", DBTypeEnum.DateTime)
			txtOpeningAmount.Text = DBCommon.StringDBValue(accountStartBallanceRow, "amount", DBTypeEnum.Currency)
			Dim id As Guid = IIf(m_DOfficeDealsId = Guid.Empty, WorkspaceState.CurrentUser.Id, AccessInspector.GetRowAuthor(accountRow))
		End Sub

		' ВАЛИДАЦИЯ ЗАПОЛНЕНИЯ КОНТРОЛОВ
		Private Function ValidateForm() As Boolean

			' Every check below reports into one context, and Validated combines their results.
			Dim objValidation As New Validation.ValidationContext(tolValidation)
			objValidation.ValidateRequired(txtName, -1, False)

			objValidation.ValidateRequired(mtbOpeningDate)
			objValidation.ValidateDate(mtbOpeningDate, False)

			objValidation.ValidateRequired(txtOpeningAmount, -1, False)
			' The amount may take any value in Double's range, negative values included.
			objValidation.ValidateCurrency(txtOpeningAmount, Double.MinValue, Double.MaxValue)
			Return objValidation.Validated
		End Function

		Private Sub Controls_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtName.TextChanged, _
																		  mtbOpeningDate.TextChanged, _
																		  txtOpeningAmount.TextChanged

			btnOk.Enabled = ValidateForm()
		End Sub

		Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
			Me.Cursor = Cursors.WaitCursor
			Try
				' The new-versus-edit decision comes from the id passed in, not from the dataset.
				Dim bNew As Boolean = m_DOfficeDealsId = Guid.Empty
				' для Enterprise проверяем доступ к объекту
				Try
					If OBVEVO.Common.Common.g_IsEnterprise Then
						Dim b_permission As Boolean = False
						If bNew Then
							' A new group needs Create permission and an existing one needs
							' Update. Any exception from the check is swallowed below, and saving
							' then proceeds.
							b_permission = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, mobjSendToEfrsbProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
						Else
							b_permission = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, mobjSendToEfrsbProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
						End If
						If Not b_permission Then
							Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
							Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
							' The outer Finally still restores the cursor after this early exit.
							Exit Sub
						End If
					End If
				Catch ex As Exception ' если нет доступа к функции проверки -- игнорируем 
				End Try

				' Сохраняем
				Dim accountRow As AccountDS.AccountRow = Me.m_AccountDS.Account(0)
				Dim objAccount As AccountDS.AccountDataTable = Me.m_AccountDS.Account
				' Устанавилаем общие поля для новой записи
				If bNew Then
					DBCommon.SetDbValue(accountRow, "manproc_id", Util.FormatGuid(m_ManProcId), DBTypeEnum.Guid)
					' The name test ignores case and surrounding spaces. The group is flagged main
					' only if no group of the procedure is main yet. For example, "Основной счёт"
					' added where a main group already exists is not flagged.
					If txtName.Text.ToLower.Trim.Contains("основной") Then
						Dim accounts As AccountDS.AccountDataTable = BO.AccountBO.GetAll(m_ManProcId, Nothing).Account
						If accounts.FirstOrDefault(Function(account) account.is_main) Is Nothing Then
							DBCommon.SetDbValue(accountRow, "is_main", True, DBTypeEnum.Boolean)
						End If
					End If

				End If
				' редактируемые поля для новой и существующей учётной группы 
				DBCommon.SetDbValue(accountRow, "account_name", txtName.Text, DBTypeEnum.String)
				DBCommon.SetDbValue(accountRow, "notes", txtNotes.Text, DBTypeEnum.String)
				DBCommon.SetDbValue(accountRow, "inreport", cbInReport.Checked, DBTypeEnum.Boolean)

				Dim startCount As AccountDS.AccountTransactionRow = Me.m_AccountDS.AccountTransaction(0)
				Dim starntCountObj As AccountDS.AccountTransactionDataTable = Me.m_AccountDS.AccountTransaction
				' Both the transaction date and the payment date take the single opening-date
				' field.
				DBCommon.SetDbValue(startCount, "transaction_date", mtbOpeningDate.Text, DBTypeEnum.DateTime)
				DBCommon.SetDbValue(startCount, "payment_date", mtbOpeningDate.Text, DBTypeEnum.DateTime)
				DBCommon.SetDbValue(startCount, "amount", txtOpeningAmount.Text, DBTypeEnum.Currency)


				' Saves the account and transaction rows together in one dataset update.
				BO.AccountBO.Update(Me.m_AccountDS)

				' Применяем флаг отображения в отчете ко всем имеющимся движениям по счету
				BO.AccountBO.UpdateAllLinkedTransactionsReportVisibility(m_DOfficeDealsId, cbInReport.Checked, Nothing)

				If bNew Then
					' The statistic is sent only after a successful save of a new group.
					CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateAccountGroup, Nothing)
				End If
			Catch ex As Exception
				Alert.ShowErrorBox(ex)
				' On failure, the result is reset to None, so a modal form is not closed by the
				' error.
				Me.DialogResult = System.Windows.Forms.DialogResult.None
			Finally
				Me.Cursor = Cursors.Default
			End Try
		End Sub

	End Class
End Namespace
