' Event handlers and helper types for an item edit form in the creditor claims module. Choosing a
' group refills the purpose combo box from a fixed list for that group. Four money text boxes each
' share a click/focus-loss pattern driven by a per-box flag field. Statistics go to the datamart
' at most once per form instance where a flag guards them. Closing with Cancel can roll back
' attached-file changes. Link labels open the expenses and exclusion-reason dialogs, and
' ClaimRecord and AssetsTagItem are display wrappers whose ToString supplies combo box text.
Imports System.Text
Imports AMA.CaseBook
Imports GARTARO.Data
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Controllers
Imports GARTARO.Data.CS.BankruptcyEstate.ExpensesForSecuringCollateralProperty.Models
Imports GARTARO.Data.CS.BankruptcyEstate.ExpressAudit
Imports GARTARO.Domain.Debtor.BankAccount
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.Data.CS.Debtor.Model
Imports OBVEVO.UIBase
Namespace CreditorClaims
Partial Public Class ItemEditForm
    Inherits Form

#Region " Private Members "

#End Region

    ''' <summary>
    ''' Refills comboAppointmentObject with the purpose list for the group currently chosen in
    ''' comboGroups. A selected item is required, since ToString is called on it directly. A group
    ''' text matching no Case leaves the purpose list exactly as it was.
    ''' </summary>
    Public Sub UpdateAppointmentObjects()
        ' The draw mode is set on every refill, before the item list changes, so it holds whatever
        ' list is loaded.
        comboAppointmentObject.DrawMode = DrawMode.OwnerDrawVariable
        ' LTrim strips leading spaces from the group text, so " Здания" still matches its Case;
        ' trailing spaces are kept and would prevent a match.
        Select Case LTrim(comboGroups.SelectedItem.ToString())
            Case "Земельный участок"
                ' Only the land plot and isolated premises groups disable cmbAssestTag. The
                ' buildings and structures groups leave its Enabled state as it was.
                cmbAssestTag.Enabled = False
                comboAppointmentObject.Items.Clear()
                ' Clearing before AddRange keeps lists from piling up when the group changes
                ' repeatedly. Each list starts with an empty string, so a blank purpose can be
                ' chosen.
                comboAppointmentObject.Items.AddRange(New Object() {"",
                    "Земельный участок",
                    "Земельный участок сельскохозяйственного назначения",
                    "Земельный участок для ведения товарного сельского хозяйства",
                    "Земельный участок для ведения подсобного сельского хозяйства",
                    "Земельный участок для ведения сельского хозяйства в исследовательских целях",
                    "Земельный участок для ведения сельского хозяйства в учебных целях",
                    "Земельный участок для ведения крестьянского (фермерского) хозяйства",
                    "Земельный участок для огородничества",
                    "Земельный участок для сенокошения и выпаса скота",
                    "Земельный участок под служебный надел",
                    "Земельный участок для иных сельскохозяйственных целей",
                    "Земельный участок для ведения личного подсобного хозяйства",
                    "Земельный участок для садоводства",
                    "Земельный участок для индивидуального садоводства",
                    "Земельный участок для коллективного садоводства",
                    "Земельный участок для дачного строительства",
                    "Земельный участок для традиционных народных промыслов",
                    "Земельный участок для ведения охотничьего хозяйства",
                    "Земельный участок для разведения диких животных",
                    "Земельный участок для рыбоводства",
                    "Земельный участок для размещения объектов жилой застройки",
                    "Земельный участок для размещения объектов многоквартирной жилой застройки",
                    "Земельный участок для размещения объектов усадебной застройки",
                    "Земельный участок для размещения объектов многоквартирной жилой застройки с объектами обслуживания",
                    "Земельный участок для размещения объектов усадебной застройки (строительства и обслуживания жилого дома) с объектами обслуживания",
                    "Земельный участок для размещения объектов улично-дорожной сети общего пользования",
                    "Земельный участок для размещения объектов промышленности",
                    "Земельный участок для размещения объектов горнодобывающей промышленности",
                    "Земельный участок для размещения объектов обрабатывающей промышленности",
                    "Земельный участок для размещения объектов транспорта",
                    "Земельный участок для размещения объектов железнодорожного транспорта",
                    "Земельный участок для размещения объектов автомобильного транспорта",
                    "Земельный участок для размещения объектов городского электрического транспорта",
                    "Земельный участок для размещения объектов трубопроводного транспорта",
                    "Земельный участок для размещения объектов внутреннего водного транспорта",
                    "Земельный участок для размещения объектов воздушного транспорта",
                    "Земельный участок для размещения объектов связи",
                    "Земельный участок для размещения объектов энергетики",
                    "Земельный участок для размещения объектов обороны и государственной безопасности",
                    "Земельный участок для размещения объектов иного назначения",
                    "Земельный участок для размещения объектов административного назначения",
                    "Земельный участок для размещения объектов финансового назначения",
                    "Земельный участок для размещения объектов розничной торговли",
                    "Земельный участок для размещения объектов по ремонту и обслуживанию автомобилей (в том числе автомобильных заправочных и газонаполнительных станций)",
                    "Земельный участок для размещения автостоянок и гаражей",
                    "Земельный участок для размещения объектов оптовой торговли, материально-технического и продовольственного снабжения, заготовок и сбыта продукции",
                    "Земельный участок для размещения объектов общественного питания",
                    "Земельный участок для размещения объектов гостиничного назначения",
                    "Земельный участок для размещения объектов здравоохранения и предоставления социальных услуг",
                    "Земельный участок для размещения объектов образования и воспитания",
                    "Земельный участок для размещения объектов научного назначения и научного обслуживания",
                    "Земельный участок для размещения объектов религиозного (культового) назначения",
                    "Земельный участок для размещения мест погребения",
                    "Земельный участок для размещения объектов физкультурно-оздоровительного и спортивного назначения",
                    "Земельный участок для размещения объектов культурно-просветительного и зрелищного назначения",
                    "Земельный участок для размещения объектов бытового обслуживания населения",
                    "Земельный участок для размещения объектов коммунального хозяйства",
                    "Земельный участок для размещения объектов экстерриториального назначения",
                    "Земельный участок для размещения объектов гидрометеорологического назначения",
                    "Земельный участок для размещения объектов неустановленного назначения",
                    "Земельный участок природоохранного назначения",
                    "Земельный участок оздоровительного назначения",
                    "Земельный участок рекреационного назначения",
                    "Земельный участок историко-культурного назначения",
                    "Земельный участок лесохозяйственного назначения",
                    "Земельный участок водохозяйственного назначения",
                    "Земельный участок запаса",
                    "Земельный участок неустановленного назначения"})
            ' Buildings group: the list is replaced, but cmbAssestTag is not touched here.
            Case "Здания"
                comboAppointmentObject.Items.Clear()
                comboAppointmentObject.Items.AddRange(New Object() {"",
                    "Здание",
                    "Здание жилое",
                    "Здание жилое общего назначения",
                    "Здание многоквартирного жилого дома",
                    "Здание блокированного жилого дома",
                    "Здание одноквартирного жилого дома",
                    "Здание жилое специального назначения",
                    "Здание общежития",
                    "Здание спального корпуса школ-интернатов, детских домов",
                    "Здание дома для престарелых и инвалидов",
                    "Памятник исторический, идентифицированный в основном как жилой дом",
                    "Здание нежилое",
                    "Здание специализированное сельскохозяйственного назначения",
                    "Здание специализированное растениеводства",
                    "Здание специализированное животноводства",
                    "Здание специализированное лесохозяйственного назначения",
                    "Здание специализированное для рыбоводства",
                    "Здание специализированное горнодобывающей промышленности",
                    "Здание специализированное для добычи и переработки торфа",
                    "Здание специализированное для добычи нефти и газа",
                    "Здание горнодобывающей промышленности иного назначения",
                    "Здание специализированное обрабатывающей промышленности",
                    "Здание специализированное для производства продуктов питания, включая напитки, и табака",
                    "Здание специализированное для производства текстильных, швейных и кожаных изделий",
                    "Здание специализированное для обработки древесины и производства изделий из дерева, включая мебель",
                    "Здание специализированное для переработки нефти и газа, производства химических веществ, резиновых и пластмассовых изделий, прочих неметаллических минеральных продуктов",
                    "Здание специализированное для производства строительных материалов",
                    "Здание специализированное для металлургического производства и металлообработки",
                    "Здание специализированное для производства машин и оборудования (машиностроения)",
                    "Здание специализированное для производства электротехнического, электронного и оптического оборудования",
                    "Здание специализированное для производства транспортных средств и оборудования",
                    "Здание обрабатывающей промышленности иного назначения",
                    "Здание специализированное транспорта",
                    "Здание специализированное железнодорожного транспорта",
                    "Здание специализированное автомобильного транспорта",
                    "Здание специализированное городского электрического транспорта",
                    "Здание специализированное трубопроводного транспорта",
                    "Здание специализированное внутреннего водного транспорта",
                    "Здание специализированное воздушного транспорта",
                    "Здание специализированное связи",
                    "Здание специализированное энергетики",
                    "Здание специализированное иного назначения",
                    "Здание специализированное для ремонта и технического обслуживания автомобилей (в том числе автомобильные заправочные и газонаполнительные станции)",
                    "Здание специализированное организаций оптовой торговли, материально-технического снабжения и сбыта продукции",
                    "Здание специализированное розничной торговли",
                    "Здание гостиниц, мотелей, кемпингов",
                    "Здание специализированное здравоохранения и предоставления социальных услуг",
                    "Здание специализированное лечебно-санитарного назначения (морг)",
                    "Здание специализированное для общественного питания",
                    "Здание специализированное складов, торговых баз, баз материально-технического снабжения, хранилищ",
                    "Здание специализированное научно-исследовательских, проектных, конструкторских организаций, информационных центров, общественных организаций и государственных архивов",
                    "Здание административно-хозяйственное",
                    "Здание специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел",
                    "Здание специализированное для размещения представительств иностранных государств",
                    "Здание специализированное финансового назначения",
                    "Здание специализированное для образования и воспитания",
                    "Здание специализированное для лечебно-профилактических и санаторно-курортных целей",
                    "Здание специализированное коммунального хозяйства",
                    "Здание специализированное культурно-просветительного и зрелищного назначения",
                    "Здание специализированное религиозного (культового) назначения",
                    "Здание специализированное для ритуально-похоронного обслуживания",
                    "Здание специализированное физкультурно-оздоровительного и спортивного назначения",
                    "Здание специализированное для бытового обслуживания населения",
                    "Здание специализированное для оказания ветеринарных услуг",
                    "Здание специализированное для размещения подразделений по чрезвычайным ситуациям",
                    "Здание специализированное для организации азартных игр",
                    "Здание многофункциональное",
                    "Памятник исторический, идентифицированный в основном как нежилой дом",
                    "Садовый, дачный домик (дача)",
                    "Здание неустановленного назначения"})
            ' Structures group: as with buildings, only the purpose list changes.
            Case "Сооружения"
                comboAppointmentObject.Items.Clear()
                comboAppointmentObject.Items.AddRange(New Object() {"",
                    "Сооружение",
                    "Сооружение специализированное сельскохозяйственного назначения",
                    "Сооружение специализированное лесохозяйственного назначения",
                    "Сооружение специализированное для рыбоводства",
                    "Сооружение специализированное горнодобывающей промышленности",
                    "Сооружение специализированное обрабатывающей промышленности",
                    "Сооружение специализированное транспорта",
                    "Сооружение специализированное железнодорожного транспорта",
                    "Сооружение специализированное автомобильного транспорта и автодорожного хозяйства",
                    "Сооружение специализированное городского электрического транспорта",
                    "Сооружение специализированное трубопроводного транспорта",
                    "Сооружение специализированное внутреннего водного транспорта",
                    "Сооружение специализированное воздушного транспорта",
                    "Сооружение специализированное связи",
                    "Сооружение специализированное энергетики",
                    "Сооружение специализированное водохозяйственного назначения",
                    "Сооружение специализированное коммунального хозяйства",
                    "Сооружение специализированное складов, хранилищ",
                    "Сооружение специализированное природоохранного назначения",
                    "Сооружение специализированное оздоровительного назначения",
                    "Сооружение специализированное рекреационного назначения",
                    "Сооружение специализированное историко-культурного назначения",
                    "Сооружение специализированное для культурно-просветительного и зрелищного назначения",
                    "Сооружение специализированное религиозного (культового) назначения",
                    "Сооружение специализированное физкультурно-оздоровительного и спортивного назначения",
                    "Сооружение специализированное научного назначения",
                    "Сооружение специализированное геодезического назначения",
                    "Сооружение специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел",
                    "Сооружение специализированное для размещения подразделений по чрезвычайным ситуациям",
                    "Сооружение специализированное гражданской обороны",
                    "Сооружение многофункциональное",
                    "Сооружение неустановленного назначения"})
            Case "Изолированное помещение"
                ' Isolated premises group: like land plots, this disables cmbAssestTag before the
                ' list is replaced.
                cmbAssestTag.Enabled = False
                comboAppointmentObject.Items.Clear()
                comboAppointmentObject.Items.AddRange(New Object() {"",
                    "Изолированное помещение",
                    "Помещение, относящееся к жилищному фонду",
                    "Квартира",
                    "Секция (ячейка жилая) общежития",
                    "Жилая комната",
                    "Вспомогательное помещение жилого дома",
                    "Специальное жилое помещение",
                    "Помещение, не относящееся к жилищному фонду",
                    "Производственное помещение",
                    "Административное помещение",
                    "Торговое помещение",
                    "Административно-торговое помещение",
                    "Складское помещение",
                    "Помещение образовательного, воспитательного и научного назначения",
                    "Помещение санитарно-бытового назначения",
                    "Помещение здравоохранения",
                    "Помещение общественного питания",
                    "Помещение коммунального хозяйства",
                    "Помещение для оказания ветеринарных услуг",
                    "Помещение культурно-просветительного и зрелищного назначения",
                    "Помещение физкультурно-оздоровительного и спортивного назначения",
                    "Помещение транспортного назначения",
                    "Вспомогательное (подсобное) помещение, не относящееся к жилищному фонду",
                    "Помещение связи",
                    "Помещение для размещения представительств иностранных государств",
                    "Помещение финансового назначения",
                    "Помещение специализированное для органов государственного управления, обороны, государственной безопасности, внутренних дел",
                    "Помещение для ритуально-похоронного обслуживания",
                    "Помещение бытового обслуживания населения",
                    "Помещение для размещения подразделений по чрезвычайным ситуациям",
                    "Помещение гражданской обороны",
                    "Помещение для организации азартных игр",
                    "Помещение многофункциональное",
                    "Машино-место",
                    "Помещение неустановленного назначения"})
        End Select
    End Sub

    ''' <summary>
    ''' Returns the contact's short name when it has one, otherwise its full name. For example, a
    ''' row with a null or empty shortname yields ContactFullName.
    ''' </summary>
    Private Function GetContactDisplayName(ByVal contact As ContactDS.ContactRow) As String
        Dim result As String
        ' IsshortnameNull is checked first because reading a null column through a typed DataSet
        ' property throws. OrElse short-circuits, so shortname is read only when it is not null.
        If contact.IsshortnameNull() OrElse String.IsNullOrEmpty(contact.shortname) Then
            result = contact.ContactFullName
        Else
            result = contact.shortname
        End If
        Return result
    End Function

#Region " Events "

    ''' <summary>
    ''' Runs on Click, not on focus entry. The first click after the box loses focus selects all of
    ''' its text, and later clicks leave the caret where the user put it.
    ''' </summary>
    Private Sub OnSumEnter(ByVal sender As Object, ByVal e As EventArgs) Handles txtSum.Click
        ' With _flag5 False (fresh focus), the whole amount is selected so typing replaces it.
        ' Once the flag is True, a second click can place the caret inside the text.
        If Not _flag5 Then
            txtSum.SelectAll()
        End If
        _flag5 = True
    End Sub

    ''' <summary>
    ''' Clears _flag5 so the next click selects all again. A box left empty or whitespace-only is
    ''' filled with Util.FormatCurrency(0.0), so it never stays blank after losing focus.
    ''' </summary>
    Private Sub OnSumLeave(ByVal sender As Object, ByVal e As EventArgs) Handles txtSum.LostFocus
        _flag5 = False
        If txtSum.Text.Trim() = "" Then
            txtSum.Text = Util.FormatCurrency(0.0)
        End If
    End Sub

    ''' <summary>
    ''' Same select-on-first-click pattern as txtSum, using _flag2 as its own state.
    ''' </summary>
    Private Sub OnPriceBalanceEnter(ByVal sender As Object, ByVal e As EventArgs) Handles txtPriceBalance.Click
        If Not _flag2 Then
            txtPriceBalance.SelectAll()
        End If
        _flag2 = True
    End Sub

    ''' <summary>
    ''' Resets _flag2 and fills a blank txtPriceBalance with the formatted zero amount.
    ''' </summary>
    Private Sub OnPriceBalanceLeave(ByVal sender As Object, ByVal e As EventArgs) Handles txtPriceBalance.LostFocus
        _flag2 = False
        If txtPriceBalance.Text.Trim() = "" Then
            txtPriceBalance.Text = Util.FormatCurrency(0.0)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for txtPricePermanent, guarded by _flag3.
    ''' </summary>
    Private Sub OnPricePermanentEnter(ByVal sender As Object, ByVal e As EventArgs) Handles txtPricePermanent.Click
        If Not _flag3 Then
            txtPricePermanent.SelectAll()
        End If
        _flag3 = True
    End Sub

    ''' <summary>
    ''' Resets _flag3 and replaces a blank or whitespace-only value with the formatted zero amount.
    ''' </summary>
    Private Sub OnPricePermanentLeave(ByVal sender As Object, ByVal e As EventArgs) Handles txtPricePermanent.LostFocus
        _flag3 = False
        If txtPricePermanent.Text.Trim() = "" Then
            txtPricePermanent.Text = Util.FormatCurrency(0.0)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for txtPriceEstimation, guarded by _flag4.
    ''' </summary>
    Private Sub OnPriceEstimationEnter(ByVal sender As Object, ByVal e As EventArgs) Handles txtPriceEstimation.Click
        If Not _flag4 Then
            txtPriceEstimation.SelectAll()
        End If
        _flag4 = True
    End Sub

    ''' <summary>
    ''' Resets _flag4 and puts the formatted zero back into an empty estimation box.
    ''' </summary>
    Private Sub OnPriceEstimationLeave(ByVal sender As Object, ByVal e As EventArgs) Handles txtPriceEstimation.LostFocus
        _flag4 = False
        If txtPriceEstimation.Text.Trim() = "" Then
            txtPriceEstimation.Text = Util.FormatCurrency(0.0)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every tab switch but sends the bidding-preparation statistic only the first time
    ''' that tab is selected.
    ''' </summary>
    Private Sub OnBiddingTabShown(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl1.SelectedIndexChanged
        If TabControl1.SelectedTab.Equals(TabBiddingPreparation) AndAlso Not _biddingStatisticSent Then
            ' The flag is set before the send and is not cleared in this handler. Returning to the
            ' bidding tab later in the same form instance sends nothing more.
            _biddingStatisticSent = True
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.KMItemPropsShowBiddingPrepareTab, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Sends the bidding stage change statistic at most once per form instance, guarded by _flag10.
    ''' The page argument is not used in the body.
    ''' </summary>
    Private Sub SendPageStatistic(ByVal page As String)
        If Not _flag10 Then
            _flag10 = True
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.KMItemPropsChangeBiddingStage, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when the form closes with DialogResult Cancel and the attached
    ''' files report unsaved changes. Any other close goes through untouched.
    ''' </summary>
    Private Sub OnFormClosingConfirm(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' AndAlso short-circuits, so HaveChanges is read only when _attachedFiles exists.
        If DialogResult = DialogResult.Cancel AndAlso _attachedFiles IsNot Nothing AndAlso _attachedFiles.HaveChanges Then
            ' Answering No skips the rollback and cancels the close, so the user stays on the form
            ' with changes intact.
            If Alert.YesNo(Me, "Изменения на вкладке ""Фотографии"" будут утеряны, продолжить?") Then
                ' CancelChanges returns the names of files it could not delete. The close proceeds
                ' silently when that list is empty.
                Dim notDeleted As List(Of String) = _attachedFiles.CancelChanges()
                If notDeleted.Any() Then
                    Dim sb As New StringBuilder()
                    For Each fileName As String In notDeleted
                        ' Each name goes on a new line after a dash and a no-break space. For
                        ' {"a.jpg", "b.jpg"} this gives CRLF-NBSPa.jpg CRLF-NBSPb.jpg.
                        sb.AppendFormat("{0}-{1}{2}", vbCrLf, ChrW(&HA0), fileName)
                    Next
                    ' In the format string, {0} is the line break and {1} the list built above.
                    ' Yes keeps the leftover files and lets the form close; No keeps the form
                    ' open.
                    If Not Alert.YesNo(Me, String.Format("Не удалось удалить файл с именем: {1}{0}Возможно файл открыт или используется в другом приложении.{0}{0}Оставить и закрыть окно?", vbCrLf, sb.ToString())) Then
                        ' CancelChanges has already run at this point, so the file list is rebound
                        ' before the form is kept open.
                        BindFileList()
                        e.Cancel = True
                        Return
                    End If
                End If
            Else
                ' Declining the first prompt keeps the form open without touching attached files.
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the expenses dialog for the current estate and collateral and keeps whatever
    ''' claim-paid info it returns.
    ''' </summary>
    Private Sub OnOpenExpensesClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkExpensesProperty.LinkClicked
        Dim claimProvider As New CurrentClaimProvider()
        Dim licenseId As String = String.Empty
        ' With no current license, an empty string is passed as the license id.
        If LicenseManager2.CurrentLicense IsNot Nothing Then
            licenseId = LicenseManager2.CurrentLicense.license_id
        End If
        Dim maxSupportDate As Date = WorkspaceState.MaxSupportDate
        Dim accountBridge As New DebtorAccountBridge()
        ' The dialog receives license, support date, debtor, user and this form as owner. Its
        ' return value decides whether anything on this form changes.
        Dim claimPaid As InfoForClaimPaidModel = ExpensesForSecuringCollateralPropertyController.OpenFormExpensesForSecuringCollateralProperty(EstateId, CollateralId, GetInfoForClaimPaid, claimProvider, licenseId, maxSupportDate, accountBridge, AMAState.DebtorID, WorkspaceState.CurrentUser.Id, Me)
        ' A Nothing result leaves _claimPaidInfo and the link text unchanged. Only a returned
        ' model replaces the stored info and refreshes the link.
        If claimPaid IsNot Nothing Then
            _claimPaidInfo = claimPaid
            RefreshExpenseLink()
        End If
    End Sub

    ''' <summary>
    ''' ItemSold1 is shown exactly while the sold check box is checked.
    ''' </summary>
    Private Sub OnSoldCheckChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbItemSold.CheckedChanged
        ItemSold1.Visible = cbItemSold.Checked

    End Sub

    ''' <summary>
    ''' Lets the user edit the reason the item is excluded and mirrors it into the link text.
    ''' </summary>
    Private Sub OnReasonForExclusionClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkReasonForExclusion.LinkClicked
        Dim reason As String = String.Empty
        ' The statistic is sent on every click, before the dialog opens and whether or not the
        ' user confirms.
        SendStatistic(Interop.Datamart.DMStatisticSections.ReasonExcludedFromKM)
        ' A null reason column is passed to the dialog as an empty string, avoiding the typed-row
        ' exception on reading null.
        If Not ItemListRow.Isreason_for_exclusionNull() Then
            reason = ItemListRow.reason_for_exclusion
        End If
        Dim reasonForm = New GARTARO.Data.CS.BankruptcyEstate.ReasonForObjectExclusion.FormReasonForObjectExclusion(reason, EstateId)
        reasonForm.ShowDialog()
        ' Only OK writes back. Cancelling leaves both the row and the link text as they were.
        If reasonForm.DialogResult = DialogResult.OK Then
            ItemListRow.reason_for_exclusion = reasonForm.ReasonForExclusion
            ' An empty reason shows the default label text "Основание" instead of a blank link.
            If Not String.IsNullOrEmpty(ItemListRow.reason_for_exclusion) Then
                linkReasonForExclusion.Text = ItemListRow.reason_for_exclusion
            Else
                linkReasonForExclusion.Text = "Основание"
            End If
        End If
        ' Forms shown with ShowDialog are not disposed when closed, so disposal here releases the
        ' dialog after its result has been read.
        reasonForm.Dispose()
    End Sub

    ''' <summary>
    ''' Logs the instruction statistic, then opens the instruction address through the shell's
    ''' default handler.
    ''' </summary>
    Private Sub OnInstructionLinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkInstruction.LinkClicked
        SendStatistic(Interop.Datamart.DMStatisticSections.InstructionBidding)
        ' Process.Start with a URL string hands it to the system's registered handler, typically a
        ' browser.
        Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(40))

    End Sub

    ''' <summary>
    ''' Shared helper for sending one datamart statistic section with no extra data. The cast to
    ''' MainController throws if the controller instance is of another type.
    ''' </summary>
    Private Shared Sub SendStatistic(ByVal section As Interop.Datamart.DMStatisticSections)
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(section, Nothing)

    End Sub

    ''' <summary>
    ''' Every text change reloads the accounts with the current search text. The null-conditional
    ''' passes Nothing instead of throwing if the box is absent.
    ''' </summary>
    Private Sub OnAccountSearchTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbAccountSearch.TextChanged
        ReloadAccounts(tbAccountSearch?.Text)
    End Sub

    ''' <summary>
    ''' mtbDateReg on Enter: the sender is cast to MaskedTextBox and passed to ResetEmptyDateMask.
    ''' </summary>
    Private Sub OnMaskedBoxEnter(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDateReg.Enter
        ResetEmptyDateMask(CType(sender, MaskedTextBox), e)
    End Sub

    ''' <summary>
    ''' Bound to mtbDateReg's Click event despite its name, so the same reset runs on clicks too.
    ''' </summary>
    Private Sub OnMaskedBoxLeave(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDateReg.Click
        ResetEmptyDateMask(CType(sender, MaskedTextBox), e)
    End Sub

    ''' <summary>
    ''' Bound to mtbDateRegTerminationRight's Enter event; it runs the shared empty-mask reset.
    ''' </summary>
    Private Sub OnMaskedBoxValidated(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDateRegTerminationRight.Enter
        ResetEmptyDateMask(CType(sender, MaskedTextBox), e)
    End Sub

    ''' <summary>
    ''' Bound to mtbDateRegTerminationRight's Click event; it repeats the same reset.
    ''' </summary>
    Private Sub OnMaskedBoxValidating(ByVal sender As Object, ByVal e As EventArgs) Handles mtbDateRegTerminationRight.Click
        ResetEmptyDateMask(CType(sender, MaskedTextBox), e)
    End Sub

    ''' <summary>
    ''' Bound to mtbWriteOffDate's Enter event and forwards it to ResetEmptyDateMask.
    ''' </summary>
    Private Sub OnMaskedBoxTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mtbWriteOffDate.Enter
        ResetEmptyDateMask(CType(sender, MaskedTextBox), e)
    End Sub

    ''' <summary>
    ''' Bound to mtbWriteOffDate's Click event; it runs the same reset as on Enter.
    ''' </summary>
    Private Sub OnMaskedBoxKeyUp(ByVal sender As Object, ByVal e As EventArgs) Handles mtbWriteOffDate.Click
        ResetEmptyDateMask(CType(sender, MaskedTextBox), e)
    End Sub

#End Region

#Region " Types "

    ''' <summary>
    ''' Combo box entry for a debtor account, or for the special "register new account" entry when
    ''' IsCreate is True.
    ''' </summary>
    Private Class ClaimRecord
        ''' <summary>
        ''' Счёт должника
        ''' </summary>
        Public Property DebtorAccount As DeptorAccountDS.DeptorAccountRow

        ''' <summary>
        ''' Необходимо создать новый счёт.
        ''' </summary>
        Public Property IsCreate As Boolean

        ''' <summary>
        ''' Является основным счетом
        ''' </summary>
        Public Property IsMain As Boolean

        ''' <summary>
        ''' Обёртка для добавления элемента "Создать новый счёт".
        ''' </summary>
        ''' <param name="accountRow">Счёт должника</param>
        ''' <param name="isCreateNew">True -Необходимо создать новый счёт; False - необходимо отредактировать.</param>
        ''' <param name="isMainAccount">Является основным счетом</param>
        Public Sub New(ByVal accountRow As DeptorAccountDS.DeptorAccountRow, Optional ByVal isCreateNew As Boolean = False, Optional ByVal isMainAccount As Boolean = False)
            ' The row is stored by reference, so the bank name filled in below is written into the
            ' caller's row as well.
            DebtorAccount = accountRow
            IsCreate = isCreateNew
            IsMain = isMainAccount
            ' The contact lookup runs only when a row exists and its bank_fullname is empty, so
            ' rows with a bank name cost no database call.
            If DebtorAccount IsNot Nothing AndAlso String.IsNullOrEmpty(DebtorAccount.bank_fullname) Then
                ' Looks up the account's contact by account_contact_id and takes the first contact
                ' row returned as the bank's full name.
                Dim contact = BO.ContactBO.GetById(DebtorAccount.account_contact_id, Nothing).Contact(0)
                DebtorAccount.bank_fullname = contact.ContactFullName
            End If
        End Sub

        ''' <summary>
        ''' Supplies the combo box display text.
        ''' </summary>
        Public Overrides Function ToString() As String
            ' The create entry returns before DebtorAccount is read, so it may be built with
            ' Nothing as its row.
            If IsCreate Then Return "Зарегистрировать новый счёт..."
            ' Builds "account - bank". For example, account "123" with bank "Bank" displays as
            ' "123 - Bank".
            Return String.Format("{0} - {1}", DebtorAccount.account, DebtorAccount.bank_fullname)
        End Function

    End Class

    ''' <summary>
    ''' Callback signature taking the list of exposure recipients.
    ''' </summary>
    Private Delegate Sub ExposureRecipientsCallback(ByVal recipients As List(Of gartaro.datamart.ExposureRecipientPro))

#End Region

End Class


''' <summary>
''' Wraps an AssetsTag value so a combo box shows the tag's description instead of the raw enum
''' name.
''' </summary>
Public Class AssetsTagItem
    Public Sub New(ByVal value As DBCommon.AssetsTag)
        m_value = value
    End Sub

    ''' <summary>
    ''' The wrapped tag, fixed at construction; it is read back when an item is chosen.
    ''' </summary>
    Public ReadOnly Property Value As DBCommon.AssetsTag
        Get
            Return m_value
        End Get
    End Property

    ''' <summary>
    ''' Display text comes from the description attribute lookup for the wrapped tag.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return DataMap.CodeAndDescriptionAttribute.GetDescription(m_value)

    End Function

    ''' <summary>
    ''' Builds items for the tags that ItemGroupBO reports for the given item group, in the order
    ''' returned.
    ''' </summary>
    Public Shared Function CreateForItemGroup(ByVal TypeItemGroupRow As ItemGroupDS.ItemGroupRow) As AssetsTagItem()
        Return CreateFromTags(BO.ItemGroupBO.GetContainsTag(TypeItemGroupRow))
    End Function

    ''' <summary>
    ''' Returns three fixed tags, cast from numeric enum values, in the order 3, 2, 4.
    ''' </summary>
    Public Shared Function GetDefaultTags() As AssetsTagItem()
        Return CreateFromTags(CType(3, DBCommon.AssetsTag), CType(2, DBCommon.AssetsTag), CType(4, DBCommon.AssetsTag))
    End Function

    ''' <summary>
    ''' Wraps each tag in input order. For example, two tags give a two-element array whose items
    ''' wrap tag(0) and tag(1).
    ''' </summary>
    Public Shared Function CreateFromTags(ByVal ParamArray tag As DBCommon.AssetsTag()) As AssetsTagItem()
        ' The upper bound is Length - 1, so an empty input gives Dim taglist(-1), a zero-length
        ' array, and the loop does not run.
        Dim taglist(tag.Length - 1) As AssetsTagItem
        For i As Integer = 0 To tag.Length - 1
            taglist(i) = New AssetsTagItem(tag(i))
        Next
        Return taglist
    End Function

    ''' <summary>
    ''' Backing field for Value, set only by the constructor.
    ''' </summary>
    Private m_value As DBCommon.AssetsTag
End Class

End Namespace
