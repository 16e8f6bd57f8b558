' Helper members of the manager procedure form: an editor for the procedure continuation history,
' two link handlers, measure-adding forwarders and several nested helper types. The history editor
' reads the first row of _managerProcedureData.ManagerProcedure. When the row has no stored
' history it builds one from the row's single continuation date. It then shows one of two dialogs
' and writes back any changed JSON and date, setting ContinueDatesChanged. Every measure forwarder
' ends in MeasureBindings.Add. The nested types hold open flags, row filter and selector
' functions, a reply-id matcher for incoming mail, and the bundle of values passed to background
' work.
#Region " Imports "
Imports System.Data.SqlTypes
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports OBVEVO
Imports OBVEVO.Common
Imports OBVEVO.Common.VariousFunction
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports agc = GARTARO.Common.CS.AppCommands
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Browsers
Imports log4net
Imports OBVEVO.Reports
Imports OBVEVO.Data.Interfaces
Imports OBVEVO.WebForms.Model
Imports System.Windows.Forms
Imports OBVEVO.ManagerProcedureSerialization
Imports GARTARO.UserPermission
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.Data.Domain
Imports OBVEVO.Data.DBCommon
Imports Interop.Datamart
Imports Interop.Instruction
Imports OBVEVO.Domain
Imports Newtonsoft.Json

#End Region

Namespace ManagerProcedureForms
    Partial Public Class ManagerProcedureForm
        Inherits System.Windows.Forms.Form
        Implements IManagerProcedurePropsExternal
        Implements IManagerProcedureForm

#Region " Variables "
#End Region

#Region " Methods "

        ''' <summary>
        ''' Returns the row's continuation date as it stands after the dialog closes, or Nothing
        ''' when the row has no date. The row's JSON and date are only rewritten when the dialog's
        ''' JSON differs from the JSON it was opened with.
        ''' </summary>
        Private Function EditProcedureContinueDate() As Nullable(Of DateTime)
            ' With no procedure row there is nothing to edit, so an error alert is shown and no
            ' dialog opens.
            If _managerProcedureData.ManagerProcedure.Count = 0 Then
                Dim nEx = New ApplicationException("Для открытия формы истории продлений процедуры должны быть загружены данные по процедуре.")
                Alert.Error(Me, nEx.Message, nEx)
                Return Nothing
            End If

            ' Only the first row is read or changed; any further rows are ignored.
            Dim nManagerRow As ManagerProcedureDS.ManagerProcedureRow = _managerProcedureData.ManagerProcedure(0)

            ' Starting from an empty string makes a null JSON column and an empty stored value
            ' take the same path in the IsNullOrEmpty checks below.
            Dim nHistoryJson = String.Empty
            If Not nManagerRow.Isprocedure_continue_history_jsonNull() Then
                nHistoryJson = nManagerRow.procedure_continue_history_json
            End If

            Dim nHasProcedureContinueDate = Not nManagerRow.Isprocedure_continueNull()

            ' Seeds the history when a date exists but no JSON does. Example: procedure_continue
            ' is set and the JSON column is null, so a one-element list with that date is
            ' serialized. It is stored on the row at once, so the row gains this JSON even if the
            ' dialog then changes nothing.
            If nHasProcedureContinueDate AndAlso String.IsNullOrEmpty(nHistoryJson) Then
                Dim nInfo = New ProcedureContinueInfo()
                nInfo.ProcedureContinueDate = nManagerRow.procedure_continue
                nHistoryJson = JsonConvert.SerializeObject(New List(Of ProcedureContinueInfo) From {
                    nInfo
                                                                                                 }
                                                          )
                nManagerRow.procedure_continue_history_json = nHistoryJson
            ElseIf Not nHasProcedureContinueDate AndAlso String.IsNullOrEmpty(nHistoryJson) Then
                ' With neither a date nor a history, the dialog gets an empty JSON array. Stored
                ' JSON that is not empty is passed through unchanged, even when the date column is
                ' null.
                nHistoryJson = "[]"
            End If

            ' Any of the three flags selects ProcedureContinueHistoryForm; otherwise
            ' ProcedureContinueHistoryForm2 is used. Both are built from the same JSON, and their
            ' results are handled the same way.
            If UseBrowserHistoryEditor OrElse CanMove OrElse IsReadOnlyMode Then
                Using nFormProcedureCont = New ProcedureContinueHistoryForm(nHistoryJson)
                    Dim nText = nFormProcedureCont.Text
                    ' The dialog title gets d_name and p_shortname appended, in the form "title
                    ' d_name, p_shortname".
                    nText = String.Format("{0} {1}, {2}", nText, nManagerRow.d_name, nManagerRow.p_shortname)
                    nFormProcedureCont.Text = nText
                    nFormProcedureCont.ShowDialog(Me)

                    ' The comparison is against the JSON the dialog was opened with, which may be
                    ' the seeded JSON. An unchanged result therefore writes nothing more and
                    ' leaves ContinueDatesChanged as it was.
                    If nHistoryJson <> nFormProcedureCont.ProcedureContinueDatesJson Then
                        nManagerRow.procedure_continue_history_json = nFormProcedureCont.ProcedureContinueDatesJson
                        ' The row's date follows the dialog. A returned date is copied in; no date
                        ' clears the column.
                        If nFormProcedureCont.ProcedureContinueDate.HasValue Then
                            nManagerRow.procedure_continue = nFormProcedureCont.ProcedureContinueDate.Value

                            ' Runs only when the general tab has a court meeting date. The date
                            ' part of the continuation is compared with the parsed court date.
                            ' Example: continuation 15.03 against court 10.03 shows the info alert
                            ' with the date as dd.MM.yyyy; equal dates show nothing.
                            If Not String.IsNullOrEmpty(_generalTab.CourtMeetingDate) Then
                                If nManagerRow.procedure_continue.Date > Convert.ToDateTime(_generalTab.CourtMeetingDate) Then
                                    Dim filter = String.Format("Процедура была продлена до {0}. Рекомендуем изменить дату и время судебного заседания по результатам процедуры.", nManagerRow.procedure_continue.ToString("dd.MM.yyyy"))
                                    Alert.Info(Me, filter)
                                End If
                            End If
                        Else
                            nManagerRow.Setprocedure_continueNull()
                        End If
                        ' Set only when the JSON changed; this method never resets it.
                        ContinueDatesChanged = True
                    End If
                End Using
            Else
                ' Same write-back and court-date check as the branch above, using the second
                ' dialog type.
                Using nFormProcedureCont = New ProcedureContinueHistoryForm2(nHistoryJson)
                    Dim nText = nFormProcedureCont.Text
                    nText = String.Format("{0} {1}, {2}", nText, nManagerRow.d_name, nManagerRow.p_shortname)
                    nFormProcedureCont.Text = nText
                    nFormProcedureCont.ShowDialog(Me)

                    If nHistoryJson <> nFormProcedureCont.ProcedureContinueDatesJson Then
                        nManagerRow.procedure_continue_history_json = nFormProcedureCont.ProcedureContinueDatesJson
                        If nFormProcedureCont.ProcedureContinueDate.HasValue Then
                            nManagerRow.procedure_continue = nFormProcedureCont.ProcedureContinueDate.Value

                            If Not String.IsNullOrEmpty(_generalTab.CourtMeetingDate) Then
                                If nManagerRow.procedure_continue.Date > Convert.ToDateTime(_generalTab.CourtMeetingDate) Then
                                    Dim filter = String.Format("Процедура была продлена до {0}. Рекомендуем изменить дату и время судебного заседания по результатам процедуры.", nManagerRow.procedure_continue.ToString("dd.MM.yyyy"))
                                    Alert.Info(Me, filter)
                                End If
                            End If
                        Else
                            nManagerRow.Setprocedure_continueNull()
                        End If
                        ContinueDatesChanged = True
                    End If
                End Using
            End If

            ' The result is read back from the row, so it is either the dialog's date or the value
            ' the row already had.
            If Not nManagerRow.Isprocedure_continueNull() Then
                Return nManagerRow.procedure_continue
            Else
                Return Nothing
            End If
        End Function




        ''' <summary>
        ''' Opens the URL returned for AboutEnterprise through the shell.
        ''' </summary>
        Private Sub OpenInstructionLink(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAboutEnterprise.LinkClicked
            Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.AboutEnterprise))
        End Sub

        Private Sub OpenMailLink(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSendEmail.LinkClicked
            ' Builds a mailto URI from the configured InfoEmail, which the shell hands to the
            ' default mail client.
            Process.Start("mailto:" & Settings.Instance.InfoEmail)
        End Sub


        ''' <summary>
        ''' Has no Handles clause, so it runs only when attached to the form's Closed event with
        ''' AddHandler.
        ''' </summary>
        Private Sub ManagerProcedureForm_Closed(ByVal sender As Object, ByVal e As EventArgs)
            UnsubscribeEvents()
        End Sub

        ''' <summary>
        ''' Each Forward sub drops the index returned by its Add function, so it fits where a Sub
        ''' taking one MeasureInfo is needed. All four pairs add to the same MeasureBindings.
        ''' </summary>
        Private Sub ForwardAddMeasureItem(ByVal measure As MeasureInfo)
            AddMeasureItem(measure)
        End Sub

        ''' <summary>
        ''' Returns whatever MeasureBindings.Add returns for the added measure.
        ''' </summary>
        Private Function AddMeasureItem(ByVal measure As MeasureInfo) As Integer
            Return MeasureBindings.Add(measure)
        End Function

        ''' <summary>
        ''' Same behaviour as ForwardAddMeasureItem under another name.
        ''' </summary>
        Private Sub ForwardAddMeasureEntry(ByVal measure As MeasureInfo)
            AddMeasureEntry(measure)
        End Sub

        Private Function AddMeasureEntry(ByVal measure As MeasureInfo) As Integer
            Return MeasureBindings.Add(measure)
        End Function

        ''' <summary>
        ''' Same behaviour as ForwardAddMeasureItem under another name.
        ''' </summary>
        Private Sub ForwardAddMeasureRecord(ByVal measure As MeasureInfo)
            AddMeasureRecord(measure)
        End Sub

        Private Function AddMeasureRecord(ByVal measure As MeasureInfo) As Integer
            Return MeasureBindings.Add(measure)
        End Function

        ''' <summary>
        ''' Same behaviour as ForwardAddMeasureItem under another name.
        ''' </summary>
        Private Sub ForwardAddMeasureRow(ByVal measure As MeasureInfo)
            AddMeasureRow(measure)
        End Sub

        Private Function AddMeasureRow(ByVal measure As MeasureInfo) As Integer
            Return MeasureBindings.Add(measure)
        End Function

#End Region

#Region " Nested types "

        ''' <summary>
        ''' Keeps ProcedureOpenFlags as a bit set; adding or removing a flag twice has no further
        ''' effect. Example with plain bits: a state of 5 with flag 4 removed gives 5 And Not 4 = 1,
        ''' and adding 4 back gives 1 Or 4 = 5.
        ''' </summary>
        Public Class FormSettingFlagsState
            Public Property FormSettingFlags As ProcedureOpenFlags

            Public Sub AddSettingFlag(ByVal flag As ProcedureOpenFlags)
                FormSettingFlags = FormSettingFlags Or flag
            End Sub

            Public Sub RemoveSettingFlag(ByVal flag As ProcedureOpenFlags)
                FormSettingFlags = FormSettingFlags And Not flag
            End Sub
        End Class

        ''' <summary>
        ''' One shared Instance carries instance methods whose signatures match the shared delegate
        ''' fields. Those fields are Shared, so every form sees the same values.
        ''' </summary>
        <Serializable>
        Friend NotInheritable Class PredicateCache
            Public Shared ReadOnly Instance As New PredicateCache()
            Public Shared GroupOneAccountFilter As Func(Of AccountDS.AccountRow, Boolean)
            Public Shared GroupTwoAccountFilter As Func(Of AccountDS.AccountRow, Boolean)
            Public Shared GroupZeroAccountFilter As Func(Of AccountDS.AccountRow, Boolean)
            Public Shared ClaimDateSelector As Func(Of CreditorRegistryDS.CreditorClaimRow, DateTime)
            Public Shared MeasureKindSelector As Func(Of MeasureInfo, String)
            Public Shared MeasureDateSelector As Func(Of MeasureInfo, Nullable(Of DateTime))
            Public Shared MeasureKindAltSelector As Func(Of MeasureInfo, String)
            Public Shared MeasureDateAltSelector As Func(Of MeasureInfo, Nullable(Of DateTime))
            Public Shared MeasureKindThirdSelector As Func(Of MeasureInfo, String)
            Public Shared MeasureDateThirdSelector As Func(Of MeasureInfo, Nullable(Of DateTime))
            Public Shared MailOutSentFilter As Func(Of MailOutDS.MailOutRow, Boolean)
            Public Shared MailOutSendDateSelector As Func(Of MailOutDS.MailOutRow, DateTime)
            Public Shared MailOutUnsentFilter As Func(Of MailOutDS.MailOutRow, Boolean)
            Public Shared MailInReceivedFilter As Func(Of MailDS.MailInRow, Boolean)
            Public Shared MailInReceiptDateSelector As Func(Of MailDS.MailInRow, DateTime)
            Public Shared MailInUnreceivedFilter As Func(Of MailDS.MailInRow, Boolean)

            ''' <summary>
            ''' A null account_group yields False, so a row without a group matches none of the
            ''' three group filters.
            ''' </summary>
            Friend Function IsGroupOneAccount(ByVal row As AccountDS.AccountRow) As Boolean
                If Not row.Isaccount_groupNull() Then
                    Return row.account_group.Equals(1)
                End If
                Return False
            End Function

            Friend Function IsGroupTwoAccount(ByVal row As AccountDS.AccountRow) As Boolean
                If Not row.Isaccount_groupNull() Then
                    Return row.account_group.Equals(2)
                End If
                Return False
            End Function

            Friend Function IsGroupZeroAccount(ByVal row As AccountDS.AccountRow) As Boolean
                If Not row.Isaccount_groupNull() Then
                    Return row.account_group.Equals(0)
                End If
                Return False
            End Function

            ''' <summary>
            ''' Reads claim_date through the typed accessor. A typed DataSet getter throws on a null
            ''' column, so the column must be set.
            ''' </summary>
            Friend Function GetClaimDate(ByVal row As CreditorRegistryDS.CreditorClaimRow) As DateTime
                Return row.claim_date
            End Function

            ''' <summary>
            ''' The three kind getters all return ВидМеры, and the three date getters all return
            ''' ДатаПринятойМеры.
            ''' </summary>
            Friend Function GetMeasureKind(ByVal measure As MeasureInfo) As String
                Return measure.ВидМеры
            End Function

            Friend Function GetMeasureDate(ByVal measure As MeasureInfo) As Nullable(Of DateTime)
                Return measure.ДатаПринятойМеры
            End Function

            Friend Function GetMeasureKindAlt(ByVal measure As MeasureInfo) As String
                Return measure.ВидМеры
            End Function

            Friend Function GetMeasureDateAlt(ByVal measure As MeasureInfo) As Nullable(Of DateTime)
                Return measure.ДатаПринятойМеры
            End Function

            Friend Function GetMeasureKindThird(ByVal measure As MeasureInfo) As String
                Return measure.ВидМеры
            End Function

            Friend Function GetMeasureDateThird(ByVal measure As MeasureInfo) As Nullable(Of DateTime)
                Return measure.ДатаПринятойМеры
            End Function

            ''' <summary>
            ''' IsSent and HasNoSendDate are exact opposites on send_date being null. Call
            ''' GetSendDate only on rows that pass IsSent, because the typed getter throws on null.
            ''' </summary>
            Friend Function IsSent(ByVal row As MailOutDS.MailOutRow) As Boolean
                Return Not row.Issend_dateNull()
            End Function

            Friend Function GetSendDate(ByVal row As MailOutDS.MailOutRow) As DateTime
                Return row.send_date
            End Function

            Friend Function HasNoSendDate(ByVal row As MailOutDS.MailOutRow) As Boolean
                Return row.Issend_dateNull()
            End Function

            ''' <summary>
            ''' The same pattern on receipt_date: IsReceived and HasNoReceiptDate are opposites, and
            ''' GetReceiptDate needs a non-null date.
            ''' </summary>
            Friend Function IsReceived(ByVal row As MailDS.MailInRow) As Boolean
                Return Not row.Isreceipt_dateNull()
            End Function

            Friend Function GetReceiptDate(ByVal row As MailDS.MailInRow) As DateTime
                Return row.receipt_date
            End Function

            Friend Function HasNoReceiptDate(ByVal row As MailDS.MailInRow) As Boolean
                Return row.Isreceipt_dateNull()
            End Function
        End Class

        ''' <summary>
        ''' Matches incoming mail rows by reply id. The constructor copies ReplyToId from another
        ''' filter, or leaves it at its default when given Nothing.
        ''' </summary>
        Friend NotInheritable Class MailReplyFilter
            Public ReplyToId As Guid

            Public Sub New(ByVal other As MailReplyFilter)
                If other IsNot Nothing Then
                    ReplyToId = other.ReplyToId
                End If
            End Sub

            ''' <summary>
            ''' A row with a null reply_id never matches, whatever ReplyToId holds.
            ''' </summary>
            Friend Function IsReplyTo(ByVal row As MailDS.MailInRow) As Boolean
                Return Not row.Isreply_idNull() AndAlso row.reply_id = ReplyToId
            End Function
        End Class

        Partial Friend NotInheritable Class BackgroundWorkArgs
            ''' <summary>
            ''' Public fields with no logic here. Whoever starts the background work must fill in
            ''' the form arguments, procedure key, event args and owning form, and ResultArgs
            ''' carries the outcome back.
            ''' </summary>
            Public FormArgs As BwFormArgs
            Public ProcedureKey As String
            Public ResultArgs As BwFormArgs
            Public WorkArgs As DoWorkEventArgs
            Public Owner As ManagerProcedureForm
        End Class

#End Region
    End Class

End Namespace
