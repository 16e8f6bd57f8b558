' Event handlers and helpers for the debtor editing form. They fill name and address fields, keep
' a cached physical-person model (_debtorPhysicalModel) in step with the JSON held by
' UcPhysicalProps1, and compare the two to detect edits. They also create contacts for newly added
' spouses and handle printing, category change, packet requests, registry extracts and clipboard
' copies. Several helpers read UcPhysicalProps1.Content first and fall back to the cache when it
' is empty, so the cache must be loaded before they run. Members implementing IExternalDebtor
' exchange JSON strings with the physical-properties control, and many actions also send a
' statistic section to the main controller.
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Domain.Debtor.BankAccount
Imports GARTARO.NameDeclension.Core
Imports GARTARO.PacketRequest.Factory
Imports GARTARO.PacketRequest.Forms
Imports GARTARO.UserPermission
Imports Interop.Datamart
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Deptor
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.Reports.BO
Imports OBVEVO.SharpUtils
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
Imports System.Web.Script.Serialization

Namespace CreditorClaims

    Partial Public Class DebtorForm
        Inherits Form
        Implements IExternalDebtor

        ''' <summary>
        ''' A null or empty last, first or middle name leaves the existing text in that box
        ''' unchanged, but txtName is overwritten every time, even with an empty string.
        ''' </summary>
        Private Sub SetNameFields(ByVal lastName As System.String, ByVal firstName As System.String, ByVal middleName As System.String, ByVal name As System.String)
            If Not String.IsNullOrEmpty(lastName) Then
                Me.tbPhysicalLastName.Text = lastName
            End If
            If Not String.IsNullOrEmpty(firstName) Then
                Me.tbPhysicalFirstName.Text = firstName
            End If
            If Not String.IsNullOrEmpty(middleName) Then
                Me.tbPhysicalMiddlename.Text = middleName
            End If

            Me.txtName.Text = name
        End Sub

        ''' <summary>
        ''' Возвращает список супругов
        ''' </summary>
        Private Function GetSpouses() As List(Of OBVEVO.Domain.Debtor.Spouse)
            Try
                ' Non-blank JSON in the control takes priority over the cache, so unsaved grid
                ' edits are returned. If the cache is Nothing, the fallback branch returns Nothing
                ' through the null-conditional.
                If UcPhysicalProps1 IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(UcPhysicalProps1.Content) Then
                    Return JsonConvert.DeserializeObject(Of OBVEVO.Domain.Debtor.DebtorPhysicalModelToLoad)(UcPhysicalProps1.Content).spouses
                Else
                    Return _debtorPhysicalModel?.spouses
                End If
            Catch ex As Exception
                ' A JSON parse failure is logged and the cached list is returned instead, so
                ' callers get the last known spouses rather than an exception.
                _log.Error("Ошибка при получении супругов из UI или кеша", ex)
                Return _debtorPhysicalModel?.spouses
            End Try
        End Function

        ''' <summary>
        ''' Обновляет кеш с данными физического должника
        ''' </summary>
        Private Function RefreshPhysicalCache() As Boolean
            ' Returns True only when the control held non-blank JSON that parsed. On a blank
            ' control or a parse error, the cache keeps its previous value, because the assignment
            ' is never reached.
            Try
                If UcPhysicalProps1 IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(UcPhysicalProps1.Content) Then
                    _debtorPhysicalModel = JsonConvert.DeserializeObject(Of OBVEVO.Domain.Debtor.DebtorPhysicalModelToLoad)(UcPhysicalProps1.Content)
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                _log.Error("Ошибка при обновлении кеша физического должника", ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Создает контакты для переданного массива супругов
        ''' </summary>
        Private Shared Sub CreateSpouseContacts(ByVal spouses As IEnumerable(Of OBVEVO.Domain.Debtor.Spouse),
                               ByVal existingSpouses As IEnumerable(Of OBVEVO.Domain.Debtor.Spouse),
                               ByVal debtor As OBVEVO.Data.DeptorDS.DeptorRow)
            ' Shared and stateless: rows are collected in a fresh ContactDS and written together
            ' in one ContactBO.UpdateAll call at the end.
            Dim contacts = New ContactDS()
            ' Only spouses that match no entry in existingSpouses (by Equals) get a contact. For
            ' example, spouses [A, B] with existing [A] creates one contact, for B. Two equal new
            ' spouses in the same list would both be created.
            For Each spouse In spouses.Where(Function(s) existingSpouses.All(Function(gs) Not gs.Equals(s)))
                Dim contactRow = contacts.Contact.NewContactRow()
                contactRow.contact_id = Guid.NewGuid()
                contactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
                ' Null or empty name parts become empty strings, so FullName and the row columns
                ' never receive Nothing.
                contactRow.lastname = If(String.IsNullOrEmpty(spouse.LastName), "", spouse.LastName)
                contactRow.firstname = If(String.IsNullOrEmpty(spouse.FirstName), "", spouse.FirstName)
                contactRow.middlename = If(String.IsNullOrEmpty(spouse.MiddleName), "", spouse.MiddleName)
                contactRow.ContactFullName = StringUtils.FullName(contactRow.firstname, contactRow.middlename,
                                                                 contactRow.lastname)
                ' The contact gets the opposite of the debtor's boolean sex flag. For a debtor
                ' with sex True ("male" in GetDebtorSex), the spouse contact gets False.
                contactRow.sex = Not debtor.sex
                ' The spouse's address goes into the second address set of the contact, the
                ' columns ending in 2.
                contactRow.post_index2 = spouse.Address.PostIndex
                contactRow.region2 = spouse.Address.Region
                contactRow.city2 = spouse.Address.City
                contactRow.a_address2 = spouse.Address.AAddress
                ' The debtor's name is declined into the genitive case for the description text
                ' that marks how the contact was created.
                Dim deb = DebtorDeclension.GetNameDeclension(debtor)
                contactRow.description =
                    $"Контрагент создан при добавлении супруга должника {DeclensionUtils.GetFullName(deb, Padezh.Genitive)}"
                contacts.Contact.AddContactRow(contactRow)
            Next

            ' No database call is made when every spouse already existed or the list was empty.
            If contacts.Contact.Any() Then
                ContactBO.UpdateAll(contacts, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Проверяет, совпадает ли состояние супругов, иждивенцев и доходов в гриде и в объекте
        ''' </summary>
        Private Function HasPhysicalChanges() As Boolean
            ' Compares the cache with the control's JSON list by list: spouses, then dependents,
            ' then incomes. Empty content counts as no change. When content is present, the cache
            ' must already be loaded, because its lists are read directly.
            If Not String.IsNullOrEmpty(UcPhysicalProps1?.Content) Then

                Dim deptor As DebtorPhysicalModelToLoad = JsonConvert.DeserializeObject(Of DebtorPhysicalModelToLoad)(UcPhysicalProps1.Content)

                ' A count difference is a change at once; otherwise elements are compared by
                ' position. So cached [A, B] against [B, A] reports a change even though the same
                ' people are present.
                If _debtorPhysicalModel.spouses.Count = deptor.spouses.Count Then
                    For i As Int32 = 0 To _debtorPhysicalModel.spouses.Count - 1
                        If Not _debtorPhysicalModel.spouses(i).Equals(deptor.spouses(i)) Then
                            Return True
                        End If
                    Next
                Else
                    Return True
                End If

                If _debtorPhysicalModel.dependents.Count = deptor.dependents.Count Then
                    For i As Int32 = 0 To _debtorPhysicalModel.dependents.Count - 1
                        If Not _debtorPhysicalModel.dependents(i).Equals(deptor.dependents(i)) Then
                            Return True
                        End If
                    Next
                Else
                    Return True
                End If

                If _debtorPhysicalModel.incomes.Count = deptor.incomes.Count Then
                    For i As Int32 = 0 To _debtorPhysicalModel.incomes.Count - 1
                        If Not _debtorPhysicalModel.incomes(i).Equals(deptor.incomes(i)) Then
                            Return True
                        End If
                    Next
                Else
                    Return True
                End If

                Return False
            Else
                Return False
            End If
        End Function

        Private Sub OnPrintDebtorClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
            ' Prints by _debtorId, then records the print statistic; the report runs before the
            ' statistic is sent.
            ReportBO.PrintDeptor(_debtorId)
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.PrintDebtor, Nothing)
        End Sub

        Private Function IsAccountStatusMismatch(ByVal bankAccount As DebtorBankAccount, accountRow As OBVEVO.Data.DeptorAccountDS.DeptorAccountRow) As Boolean
            ' A status text matches only one flag combination: open needs neither is_close nor
            ' is_blocked, blocked needs is_blocked without is_close, and closed needs is_close
            ' without is_blocked. Any other text, or both flags set, returns True. For example, a
            ' closed status with is_blocked True is a mismatch.
            If bankAccount.BankAccountStatus = "Открыт" AndAlso Not accountRow.is_close AndAlso Not accountRow.is_blocked Then
                Return False
            ElseIf bankAccount.BankAccountStatus = "Заблокирован" AndAlso Not accountRow.is_close AndAlso accountRow.is_blocked Then
                Return False
            ElseIf bankAccount.BankAccountStatus = "Закрыт" AndAlso accountRow.is_close AndAlso Not accountRow.is_blocked Then
                Return False
            Else
                Return True
            End If

        End Function

        Private Sub ShowBankCardsWarning(ByVal accountRow As OBVEVO.Data.DeptorAccountDS.DeptorAccountRow)
            ' Cards are looked up by account number for this debtor; the notice appears only when
            ' at least one card is linked, since card states are not changed here.
            Dim deptorCards = DebtorBankCardBO.GetByAccountNumber(accountRow.account, _debtorId)

            If deptorCards.DebtorBankCard.Count <> 0 Then

                Alert.Info(Me, "Статус банковского счета был изменен." & Chr(13) & Chr(10) _
                    & "Для изменения состояния карт, привязанных к данному счету, перейдите к списку банковских карт должника.")

            End If
        End Sub

        Private Sub ToggleCopyAddress(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbCopy.CheckedChanged
            ' Checking the box makes the second address read-only and binds each of its controls'
            ' Text to the matching main-address control, so later edits to the main address are
            ' mirrored.
            txtIndex2.ReadOnly = chbCopy.Checked
            If chbCopy.Checked Then
                txtIndex2.BackColor = SystemColors.Control
            Else
                txtIndex2.BackColor = SystemColors.Window
            End If
            cmbRegion2.Enabled = Not chbCopy.Checked
            txtCity2.ReadOnly = chbCopy.Checked
            txtAddress2.ReadOnly = chbCopy.Checked

            If chbCopy.Checked Then
                txtIndex2.DataBindings.Add("Text", txtIndex, "Text")
                cmbRegion2.DataBindings.Add("Text", cmbRegion, "Text")
                txtCity2.DataBindings.Add("Text", txtCity, "Text")
                txtAddress2.DataBindings.Add("Text", txtAddress, "Text")
            Else
                ' Unchecking removes every binding on these four controls; the copied text stays
                ' in the boxes and becomes editable again.
                txtIndex2.DataBindings.Clear()
                cmbRegion2.DataBindings.Clear()
                txtCity2.DataBindings.Clear()
                txtAddress2.DataBindings.Clear()
            End If
        End Sub

        Private Function IsAddressSameAsMain() As Boolean
            ' The non-short-circuit And evaluates all four comparisons; the texts must match
            ' exactly, including case and spaces.
            Return txtIndex2.Text = txtIndex.Text And _
            cmbRegion2.Text = cmbRegion.Text And _
            txtCity2.Text = txtCity.Text And _
            txtAddress2.Text = txtAddress.Text
        End Function

        Private Sub OnContactPicked(ByVal sender As UCObjectPicker, ByVal row As DataRow) Handles linkIFNS.Selected
            Dim contact As ContactDS.ContactRow = DirectCast(row, ContactDS.ContactRow)
            ' The picker shows the contact's last name, and the contact id is kept in Tag for
            ' later use.
            Me.linkIFNS.txtText.Text = contact.lastname
            Me.linkIFNS.Tag = contact.contact_id

        End Sub

        Private Sub OnEditDismissalClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llDeptorWorker.LinkClicked
            Dim f As New Dismissal.WorkerListForm(_debtorId, _debtorId2)
            f.ShowDialog()


            ' After the worker-list dialog closes, the debtor is re-read from the database and
            ' only its dismissal date is copied into the in-memory row. Other unsaved edits in
            ' _debtorDataSet are kept, and a null date in the database clears the local value.
            If _debtorDataSet.Deptor.Count > 0 Then
                Dim d As DeptorDS = DeptorBO.GetById(_debtorDataSet.Deptor(0).deptor_id)
                If d.Deptor.Count > 0 Then
                    If Not d.Deptor(0).Isdate_dismissal_workersNull() Then
                        _debtorDataSet.Deptor(0).date_dismissal_workers = d.Deptor(0).date_dismissal_workers
                    Else
                        If Not _debtorDataSet.Deptor(0).Isdate_dismissal_workersNull() Then
                            _debtorDataSet.Deptor(0).Setdate_dismissal_workersNull()
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub ToggleSex(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPhysicalWoman.CheckedChanged, rbPhysicalMan.CheckedChanged
            ' Keeps the pair exclusive: when the man button is checked it wins, otherwise the
            ' woman button is forced on.
            If Me.rbPhysicalMan.Checked Then
                Me.rbPhysicalWoman.Checked = False
                Me.rbPhysicalMan.Checked = True
            Else
                Me.rbPhysicalMan.Checked = False
                Me.rbPhysicalWoman.Checked = True
            End If

        End Sub

        Private Sub ChangeDebtorCategory(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeCategory.Click
            Dim isEntery As Boolean = Common.g_IsEnterprise
            ' A builder can be switched back only when IsBuilderEmpty reports no construction
            ' objects or builder-queue claims. Each direction asks for confirmation first and
            ' reloads the debtor through LoadDebtor2 after the category is stored.
            If DeptorBO.IsBuilder(Me.DebtorRow) Then
                If DeptorBO.IsBuilderEmpty(Me.DebtorRow.deptor_id) Then
                    If Alert.YesNo(Nothing, "Изменение категории должника с 'застройщик' на простой тип." & Chr(13) & Chr(10) _
                        & "Во всех существующих процедурах банкротства данного должника требования четвертой очереди будут перенесены в третью очередь." & Chr(13) & Chr(10) _
                        & Chr(13) & Chr(10) & "Вы уверены, что хотите изменить категорию должника?") Then
                        DeptorBO.SetCategoryEmpty(Me.DebtorRow.deptor_id)
                        LoadDebtor2()

                        Dim ad As AssemblyDS
                        ' Assembly rows fetched for _debtorId2 and the target type are given that
                        ' type and saved, after which the main form content is refreshed.
                        ad = AssemblyBO.GetByManProcIDByType(_debtorId2, AssemblyType.Creditors)
                        Dim assemblyRow As AssemblyDS.AssemblyRow
                        For Each assemblyRow In ad.Assembly
                            assemblyRow.type = AssemblyType.Creditors
                        Next
                        AssemblyBO.Update(ad)

                        Me.AMAState.MainForm.RefreshContent()
                    End If
                Else
                    Alert.Warning(Nothing, "Нельзя сменить категорию для предприятия-застройщика, так как в процедурах банкротства данного должника имеются объекты строительства или требования кредиторов в очереди участников строительства.")
                End If
            Else
                If Alert.YesNo(Nothing, "Изменение категории должника на 'застройщик'." & Chr(13) & Chr(10) _
                        & "Во всех существующих процедурах банкротства данного должника требования третьей очереди будут перенесены в четвертую очередь." & Chr(13) & Chr(10) _
                        & "Появится возможность ведения очереди участников строительства и реестра требований о передаче жилых помещений." & Chr(13) & Chr(10) _
                        & Chr(13) & Chr(10) & "Вы уверены, что хотите изменить категорию должника?") Then
                    DeptorBO.SetCategoryBuilder(Me.DebtorRow.deptor_id)
                    LoadDebtor2()

                    Dim ad As AssemblyDS

                    ad = AssemblyBO.GetByManProcIDByType(_debtorId2, AssemblyType.BuilderCreditors)
                    Dim assemblyRow As AssemblyDS.AssemblyRow
                    For Each assemblyRow In ad.Assembly
                        assemblyRow.type = AssemblyType.BuilderCreditors
                    Next
                    AssemblyBO.Update(ad)

                    Me.AMAState.MainForm.RefreshContent()
                End If
            End If
        End Sub

        Private Function SaveWithPermission() As Boolean
            Try
                ' In enterprise mode the current user needs the update operation for
                ' _projectGroup; without it a warning is shown and nothing is saved.
                If Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
                        Return False
                    End If

                    Me.SaveDebtor()

                    Return True
                Else
                    Me.SaveDebtor()
                    Return True
                End If
            Catch ex As Exception
                ' Any exception from SaveDebtor is turned into False without a message, so callers
                ' must handle a False result themselves.
                Return False
            End Try

        End Function

        Public Function LoadDebtor() As String Implements IExternalDebtor.LoadDebtor
            Dim debtor As String
            Try
                ' With stored JSON and a found management procedure, pName is set to the
                ' procedure's short name before re-serializing. A null json column or a missing
                ' procedure gives a serialized empty DebtorPhysicalModel, and any exception gives
                ' Nothing.
                If Not Me.DebtorRow.IsjsonNull() Then
                    Dim debtorM As DebtorPhysicalModelToLoad = JsonConvert.DeserializeObject(Of DebtorPhysicalModelToLoad)(Me.DebtorRow.json)

                    Dim dt As OBVEVO.Data.ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(Me.AMAState.ManProcId)

                    If dt.ManagerProcedure.Count > 0 Then
                        Dim mp As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = dt.ManagerProcedure(0)

                        debtorM.pName = mp.p_shortname
                        debtor = JsonConvert.SerializeObject(debtorM)

                        Return debtor
                    End If

                End If
                debtor = JsonConvert.SerializeObject(New DebtorPhysicalModel)

                Return debtor

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Sub InitAjaxHelper(ByVal s As Object) Implements IExternalDebtor.ajax
            ' The helper is built from the physical-properties control's browser and the passed
            ' object.
            Dim helper As DebtorAjaxHelper = New DebtorAjaxHelper(UcPhysicalProps1._browser, s)
        End Sub

        Public Function GetDebtorSex() As String Implements IExternalDebtor.GetDebtorSex
            Try
                ' True maps to "male" and False to "female"; any exception while reading the row
                ' returns Nothing.
                Return IIf(Not Me.DebtorRow.sex, "female", "male").ToString()
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Sub IsOpenPropsForm(ByVal isOpen As Boolean) Implements IExternalDebtor.IsOpenPropsForm
            ' While the properties sub-form is open, closing, OK, Cancel and Print are disabled.
            ' The packet buttons, when visible, stay disabled until it closes and there are
            ' spouses or, for the new button, dependents.
            _flagFifth = isOpen
            CloseEnabled = Not _flagFifth
            btnOk.Enabled = Not _flagFifth
            btnCancel.Enabled = Not _flagFifth
            btnPrint.Enabled = Not _flagFifth
            If btnPackageSpousesWards.Visible = True Then
                btnPackageSpousesWards.Enabled = Not _flagFifth AndAlso (HasSpouses() OrElse HasDependents())
            End If
            If btnOldPacketRequest.Visible = True Then
                btnOldPacketRequest.Enabled = Not _flagFifth AndAlso HasSpouses()
            End If
        End Sub

        Private Sub OnPacketRequestClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPackageSpousesWards.Click
            ' The ValidateForm result is used as the "has changes" flag. Changes are saved before
            ' a request form opens so that it works with stored data.
            Dim hasChange As Boolean = ValidateForm()
            If hasChange Then
                Me.SaveDebtor(Me, Nothing)
            End If

            Dim controller As MainController = DirectCast(AMABaseController.Instance, MainController)
            ' A setting chooses between the older spouse packet form and the union packet request
            ' form; each path sends its own statistic section.
            If OBVEVO.Common.Settings.Instance.UseOldPacketRequest Then
                controller.DoSendStatisticToDatamart(DMStatisticSections.SpousePacketRequest, Nothing)
                Dim spouseForm As New PacketRequestForm(_debtorId2, _caseId, _debtorId, _managerProcedureId, PartyKind.Spouse, Nothing)
                spouseForm.ShowDialog(Me)
            Else
                Dim spousesPacketBridge = New PacketRequestBridge(WorkspaceState.CurrentManagerId, Me.AMAState.DebtorID, Me.AMAState.ManProcId, Me.AMAState.ProcedureID, Me.AMAState.MainForm)

                Dim bridge As UnionPacketRequestExternal = DirectCast(PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(DB.g_Connection, spousesPacketBridge, Nothing, True), UnionPacketRequestExternal)
                controller.DoSendStatisticToDatamart(DMStatisticSections.UnionPacketRequest, Nothing)

                Using unionFrm = New UnionPacketRequestForm(bridge, PathHelper.FormsPath, PacketRequestKind.KO)
                    ' The owner window is set before the dialog is shown, and Using disposes the
                    ' form once it closes.
                    spousesPacketBridge.SetOwnerWindow(unionFrm)
                    unionFrm.ShowDialog(Me)
                End Using
            End If

            ' The debtor is reloaded and the browser navigated because the request forms may
            ' change stored data. If nothing had to be saved, the debtor form closes afterwards.
            LoadDebtor2()
            UcPhysicalProps1.NavigateToIndex()

            If hasChange = False Then Close()
        End Sub

        Private Sub RefreshTabState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabProps.SelectedIndexChanged
            ' The packet buttons are shown only on the physical tab for procedures that support
            ' packet requests; the non-short-circuit And calls ProcedureWithPacketRequest for
            ' every tab change.
            btnPackageSpousesWards.Visible = tabProps.SelectedTab Is tabPropsPhysical And DBCommon.ProcedureWithPacketRequest(_managerProcedureId)
            btnOldPacketRequest.Visible = tabProps.SelectedTab Is tabPropsPhysical And DBCommon.ProcedureWithPacketRequest(_managerProcedureId)

            If btnPackageSpousesWards.Visible = True Then
                btnPackageSpousesWards.Enabled = (HasSpouses() OrElse HasDependents())
                btnOldPacketRequest.Enabled = HasSpouses()
            End If

            ' While the properties sub-form is open, any tab switch is forced back to the physical
            ' tab.
            If _flagFifth Then
                tabProps.SelectedTab = tabPropsPhysical
            End If

            ' Entering the payments tab renders it from _paymentReceiverInfo; leaving it stores
            ' the tab's content there, so entered data survives the next render.
            If tabProps.SelectedTab Is tabReceivingPayments Then
                UcReceivingPaymentsTab1.Render(LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate, _debtorDataSet.Deptor.FirstOrDefault(), _paymentReceiverInfo, _paymentsController)
            Else
                If Not UcReceivingPaymentsTab1.Content Is Nothing Then
                    _paymentReceiverInfo = UcReceivingPaymentsTab1.Content

                End If
            End If
        End Sub

        ''' <summary>
        ''' Наличие супругов
        ''' </summary>
        Private Function HasSpouses() As Boolean
            Dim strProperty As String = UcPhysicalProps1.Content
            Dim debtorModel As OBVEVO.Domain.Debtor.DebtorPhysicalModelToLoad

            ' Same source rule as GetSpouses but without error handling: an empty control content
            ' needs a loaded cache, and invalid JSON throws to the caller.
            If String.IsNullOrEmpty(strProperty) Then
                debtorModel = _debtorPhysicalModel
            Else
                debtorModel = JsonConvert.DeserializeObject(Of DebtorPhysicalModelToLoad)(strProperty)
            End If

            Return debtorModel.spouses.Count > 0
        End Function

        ''' <summary>
        ''' Наличие иждивенцев
        ''' </summary>
        Private Function HasDependents() As Boolean
            Dim strProperty As String = UcPhysicalProps1.Content
            Dim debtorModel As OBVEVO.Domain.Debtor.DebtorPhysicalModelToLoad

            ' Mirrors HasSpouses, counting dependents instead.
            If String.IsNullOrEmpty(strProperty) Then
                debtorModel = _debtorPhysicalModel
            Else
                debtorModel = JsonConvert.DeserializeObject(Of DebtorPhysicalModelToLoad)(strProperty)
            End If

            Return debtorModel.dependents.Count > 0
        End Function

        Private Sub OnCopyAddressClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkCopyFullRegAddress.LinkClicked
            ' Builds the full registration address from the four main fields; an empty result
            ' leaves the clipboard untouched.
            Dim text As String = StringUtils.Address(txtIndex.Text, cmbRegion.Text, txtCity.Text, txtAddress.Text, StringUtils.AddressForm.Full)
            If Not String.IsNullOrEmpty(text) Then Clipboard.SetText(text)
        End Sub

        Private Sub OnCopyCoAddressClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkCopyFullRealAddress.LinkClicked
            ' Same as the registration copy, but uses the second address set.
            Dim text As String = StringUtils.Address(txtIndex2.Text, cmbRegion2.Text, txtCity2.Text, txtAddress2.Text, StringUtils.AddressForm.Full)
            If Not String.IsNullOrEmpty(text) Then Clipboard.SetText(text)
        End Sub

        Private Sub OnEgrulExtractClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExtractFromEGRUL.Click
            ' The license is re-read first; if support has expired, the activation form is shown
            ' and no extract is requested.
            WorkspaceState.InitializeLicense()
            If WorkspaceState.MaxSupportDate < Now Then
                Dim frm As New SupportActivationForm With {.StartPosition = FormStartPosition.CenterParent}
                frm.ShowDialog(Me)
                Exit Sub
            End If
            If String.IsNullOrEmpty(Me.txtOgrn.Text) AndAlso String.IsNullOrEmpty(Me.txtINN.Text) Then
                Alert.Info(Me, "Для получения выписки из ЕГРЮЛ нужно заполнить ОГРН или ИНН")
            Else
                ' OGRN or INN is required. INN alone is allowed but warns that the result may be
                ' inaccurate.
                If String.IsNullOrEmpty(Me.txtOgrn.Text) Then
                    Alert.Info(Me, "Т.к. ОГРН не заполнено, Вы можете получить неточную информацию о предприятии")
                End If
                Dim path As String = FileStorageBO.GetProcedureFolderPath(WorkspaceState.CurrentManagerId, Me.AMAState.DebtorID, Me.AMAState.ProcedureID, Nothing)
                ' The extract is written to the procedure's storage folder and named after the
                ' short name, or the full name when the short name is empty. A False result means
                ' nothing was found for the given OGRN or INN.
                If Not ExtractFromEGRUL.GenerateExtract(Me.txtINN.Text, Me.txtOgrn.Text, path, CStr(IIf(String.IsNullOrEmpty(Me.txtName.Text), Me.txtFullName.Text, Me.txtName.Text))) Then
                    Alert.Info(Me, "Для контрагента с указанными данными не найдено информации на ЕГРЮЛ. " & ControlChars.CrLf & "Проверьте правильность заполнения полей ОГРН и ИНН.")
                End If
            End If
        End Sub

        Private Sub OnPreviousFio1Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO1.PasteButtonClicked
            ' Each paste button sends its own panel to CopyPreviousFio, which fills that panel
            ' from the nearest earlier source.
            CopyPreviousFio(Me.ctlPreviousFIO1)
        End Sub
        Private Sub OnPreviousFio2Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO2.PasteButtonClicked
            CopyPreviousFio(Me.ctlPreviousFIO2)
        End Sub
        Private Sub OnPreviousFio3Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO3.PasteButtonClicked
            CopyPreviousFio(Me.ctlPreviousFIO3)
        End Sub
        Private Sub OnPreviousFio4Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO4.PasteButtonClicked
            CopyPreviousFio(Me.ctlPreviousFIO4)
        End Sub
        Private Sub OnPreviousFio5Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlPreviousFIO5.PasteButtonClicked
            CopyPreviousFio(Me.ctlPreviousFIO5)
        End Sub

        Private Sub CopyPreviousFio(ByVal fioControl As PreviousFioPanel)
            Dim debtorFio As OBVEVO.Domain.Debtor.DebtorFIO = GetPreviousFio(fioControl)
            SetFioFields(fioControl, debtorFio.Lastname, debtorFio.Firstname, debtorFio.Middlename)
        End Sub

        Private Function GetPreviousFio(ByVal fioControl As PreviousFioPanel) As OBVEVO.Domain.Debtor.DebtorFIO

            ' The panel order in this array defines what counts as "previous". A panel missing
            ' from it keeps index -1 and takes the current physical name.
            Dim fioControls() As PreviousFioPanel = New PreviousFioPanel() {ctlPreviousFIO1, ctlPreviousFIO2, ctlPreviousFIO3, ctlPreviousFIO4, ctlPreviousFIO5}
            Dim currentControlIndex As Int32 = -1
            For i As Int32 = 0 To fioControls.Length - 1
                If fioControl.Equals(fioControls(i)) Then
                    currentControlIndex = i
                    Exit For
                End If
            Next

            ' Searches backwards for the nearest earlier panel with non-blank text. Pasting into
            ' panel 4 while panel 3 is blank and panel 2 is filled copies panel 2. Panel 1, or all
            ' earlier panels blank, falls back to ReadPhysicalFio.
            If currentControlIndex > 0 Then
                For j As Int32 = currentControlIndex - 1 To 0 Step -1
                    Dim fioText As System.String = FormatFio(fioControls(j)).Trim(" ".ToCharArray())
                    If Not String.IsNullOrEmpty(fioText) Then
                        Return CreateFioFromControl(fioControls(j))
                    End If
                Next
            End If

            Return ReadPhysicalFio()
        End Function

        Private Sub RefreshFormulationExample(ByVal sender As Object, ByVal e As EventArgs) Handles ctlPreviousFIO5.FIOChanged, ctlPreviousFIO4.FIOChanged, ctlPreviousFIO3.FIOChanged, ctlPreviousFIO2.FIOChanged, ctlPreviousFIO1.FIOChanged
            ' Any panel change rebuilds the example from the debtor row's stored names and all
            ' previous names collected from the panels.
            Dim substituteFio As List(Of DebtorFIO) = CollectPreviousFios()
            Dim debtorFio As DebtorFIO = New DebtorFIO() With {
                .Lastname = Me.DebtorRow.last_name,
                .Firstname = Me.DebtorRow.first_name,
                .Middlename = Me.DebtorRow.middle_name
               }
            Dim formulation As String = PreviousFIOFormulation.GetFullFormulation(debtorFio, substituteFio, False)
            Me.txtFormulationExample.Text = formulation
        End Sub

        Public Property CloseEnabled As Boolean
            Get
                Return _flagSixth
            End Get
            Set(value As Boolean)
                ' Toggles a system-menu item through EnableMenuItem, passing 0 when enabling and 1
                ' otherwise. The getter returns only the stored flag, not the menu state.
                EnableMenuItem(GetSystemMenu(Me.Handle, False), &HF060, If(value, 0, 1))
                _flagSixth = value
            End Set
        End Property

        Public Function OpenPhysicIncomeForm(ByVal incomesJson As String) As String Implements IExternalDebtor.OpenPhysicIncomeForm
            Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
            Dim incomes As List(Of PhysicIncomes) = Nothing
            ' Uses JavaScriptSerializer on both sides. Null or empty input starts an empty list,
            ' so the result is "[]" when the dialog is cancelled.
            If Not String.IsNullOrEmpty(incomesJson) Then
                incomes = serializer.Deserialize(Of List(Of PhysicIncomes))(incomesJson)
            Else
                incomes = New List(Of PhysicIncomes)()
            End If
            Dim licenseId As String = LicenseManager2.CurrentLicense.license_id
            Dim readOnlyMode As Boolean = False
            Dim incomeWindow As PhysicIncomeWindow = New PhysicIncomeWindow(_debtorId, incomes, licenseId, readOnlyMode, WorkspaceState.MaxSupportDate)
            incomeWindow.StartPosition = FormStartPosition.CenterParent
            Try
                AddHandler incomeWindow.AddedIncome, AddressOf OnAddedIncome
                AddHandler incomeWindow.ImportIncome, AddressOf OnImportIncome
                ' Only an OK result replaces the list; on cancel the input list is serialized back
                ' unchanged.
                If incomeWindow.ShowDialog(Me) = DialogResult.OK Then
                    incomes = incomeWindow.GetFormData()
                End If
            Finally
                ' Handlers are detached in Finally so they are removed even if showing the dialog
                ' throws.
                RemoveHandler incomeWindow.AddedIncome, AddressOf OnAddedIncome
                RemoveHandler incomeWindow.ImportIncome, AddressOf OnImportIncome
            End Try
            Return serializer.Serialize(incomes)
        End Function

        Private Sub OnAddedIncome()
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.AddedDebtorIncome, Nothing)
        End Sub

        Private Sub OnImportIncome()
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ImportDebtorIncome, Nothing)
        End Sub

        ''' <summary>
        ''' These IExternalDebtor members only report statistic sections to the main controller;
        ''' they change no form data.
        ''' </summary>
        Public Sub OnSaveSpouse() Implements IExternalDebtor.OnSaveSpouse
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.AddDebtorSpouse, Nothing)
        End Sub

        Public Sub OnAddPreviousSpouseFIO() Implements IExternalDebtor.OnAddPreviousSpouseFIO
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.AddSpousePreviousFIO, Nothing)
        End Sub
    End Class

End Namespace
