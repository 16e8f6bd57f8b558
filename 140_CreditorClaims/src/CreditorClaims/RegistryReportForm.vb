' Dialog that hosts a browser page for building a creditors' claims registry report and trades
' JSON with it through the IRegistryReportData members. The constructor takes previously saved
' report JSON, a procedure type code and the procedure row. On Load the page is opened, and on
' Shown a statistic is sent. GetContent merges the saved JSON with figures counted from the
' database for the selected type and returns JSON. OkButton normalises the edited JSON, stores it
' for the procedure and closes with OK, while CloseButton closes with Cancel. RegistryReportJson
' seeds GetContent and, after OK, holds the stored text.
Imports System.Runtime.InteropServices
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces
Imports Interop.Datamart

Namespace CreditorClaims
    ''' <summary>
    ''' ComVisible makes the public members reachable through COM, which is how a WebBrowser control
    ''' lets page script call a .NET object.
    ''' </summary>
    <ComVisible(True)>
    Public Class RegistryReportForm
        Inherits WebBrowserFormBase
        Implements IRegistryReportData

#Region "fields"

        Private _manProcId As System.Guid = System.Guid.Empty
        ''' <summary>
        ''' Empty means no report was saved yet, which GetContent treats as the signal to fill
        ''' default texts from the database; after OK it holds the JSON that was stored.
        ''' </summary>
        Public RegistryReportJson As String = String.Empty
        ''' <summary>
        ''' Type code that picks the branch in GetContent and is always written into the report.
        ''' </summary>
        Private _selectedProcedureType As String = String.Empty
        Private _manProcActionStatusId As Guid = Guid.Empty
        Private _manProcRow As ManagerProcedureDS.ManagerProcedureRow
        ''' <summary>
        ''' Object ids passed to GetActionStatusText for the notification text: this one for РИ, the
        ''' next for РД, then УД, then Н.
        ''' </summary>
        Private _registryNotifyId As Guid = New Guid("{0000048A-0000-0000-0000-000000000000}")
        Private _mbfsNotifyId As Guid = New Guid("{0000047A-0000-0000-0000-000000000000}")
        Private _mbNotifyId As Guid = New Guid("{0000053E-0000-0000-0000-000000000000}")
        Private _creditorsMeetingNotifyId As Guid = New Guid("{000003F3-0000-0000-0000-000000000000}")

        Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RegistryReportForm))

        ''' <summary>
        ''' Layout is applied first, so size and title are set before the fields; the handlers
        ''' attached at the end run page navigation on Load and the statistic call on Shown.
        ''' </summary>
        Public Sub New(ByVal manProcId As System.Guid, ByVal registryReportDataJson As String, ByVal selectedProcedureType As String, ByVal managerProcedure As ManagerProcedureDS.ManagerProcedureRow)
            ApplyFormLayout()
            _manProcId = manProcId
            RegistryReportJson = registryReportDataJson
            _selectedProcedureType = selectedProcedureType
            _manProcRow = managerProcedure

            Text = "Формирование реестра требований кредиторов"
            AddHandler Load, AddressOf ShowHelpPage
            AddHandler Shown, AddressOf SendShownStatistics
        End Sub

#End Region

#Region "Конструктор"

        Public Sub ApplyFormLayout()
            Me.SuspendLayout()
            '
            'FormFormationRegisterOfCreditorsClaims
            '
            Me.ClientSize = New System.Drawing.Size(660, 438)
            ' On a working area under 720 pixels high the form takes that height and grows 20
            ' pixels wider; for example, a 700-pixel area gives a 700-pixel-high form.
            If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height < 720 Then
                Me.Height = System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height
                Me.Width = Me.Width + 20
            End If
            ' Dpi scaling against 96 dpi base dimensions lets the fixed sizes above grow on
            ' high-dpi screens.
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Location = New System.Drawing.Point(0, 0)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormFormationRegisterOfCreditorsClaims"
            Me.Text = "Формирование реестра требований кредиторов"
            Me.ResumeLayout(False)

        End Sub

#End Region

        Public Sub ShowHelpPage(sender As Object, e As EventArgs)
            ' Load navigates the hosted browser to the page path from PathHelper.
            WebBrowser.Navigate(PathHelper.FormationRegisterCreditorsClaimsHtmlPath)

        End Sub

        Public Sub SendShownStatistics(sender As Object, e As EventArgs)
            ' Reports the opening of this form to the datamart section named here, through the
            ' main controller instance cast to MainController.
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenFormFormationRegisterOfCreditorsClaims, Nothing)
        End Sub

        ''' <summary>
        ''' Closes with OK without storing anything, unlike OkButton.
        ''' </summary>
        Public Sub ConfirmAndClose()

            DialogResult = DialogResult.OK
            Close()

        End Sub

        ''' <summary>
        ''' The page's JSON is read into RegistryReportDataForBD and rewritten with Json.NET, so
        ''' only that type's fields reach the database. It is saved for this procedure before the
        ''' form closes with OK. Malformed JSON makes Deserialize throw before anything is saved.
        ''' </summary>
        Public Sub OkButton(RegistryReportData As String) Implements IRegistryReportData.OkButton

            Dim registryReportDataForBD As RegistryReportDataForBD = (New JavaScriptSerializer()).Deserialize(Of RegistryReportDataForBD)(RegistryReportData)
            RegistryReportJson = JsonConvert.SerializeObject(registryReportDataForBD)
            ManagerProcedureBO.UpdateRegistryReportInfo(_manProcId, RegistryReportJson, Nothing)
            DialogResult = DialogResult.OK
            Close()
        End Sub

        ''' <summary>
        ''' Cancel leaves RegistryReportJson and the database unchanged.
        ''' </summary>
        Public Sub CloseButton() Implements IRegistryReportData.CloseButton
            DialogResult = DialogResult.Cancel
            Close()
        End Sub

        ''' <summary>
        ''' Counts this procedure's creditor claims whose review_sent is set and equals 2; rows with
        ''' a null review_sent are filtered out before the value is read. A count of zero yields an
        ''' empty string.
        ''' </summary>
        Public Function GetCountReviewText() As String Implements IRegistryReportData.GetCountReviewText
            Dim totalViewed As Integer = 0
            Dim countReviewedText = String.Empty
            Dim creditorClaimRows = CreditorClaimBO.GetAllByManProcId(_manProcId, False).CreditorClaim.Where(Function(u) Not u.Isreview_sentNull() AndAlso u.review_sent = 2)
            totalViewed = creditorClaimRows.Count()

            If totalViewed > 0 Then
                ' GetNumEnding receives the count and three wordings of the same sentence;
                ' whatever it returns is formatted with the count in place of {0}.
                countReviewedText = String.Format(StringUtils.GetNumEnding(totalViewed, New String() {"(По данным раздела Реестр кредиторов АУ направил {0} возражение)", "(По данным раздела Реестр кредиторов АУ направил {0} возражения)", "(По данным раздела Реестр кредиторов АУ направил {0} возражений)"}), totalViewed)
            End If
            Return countReviewedText
        End Function

        Public Function GetContent() As String Implements IRegistryReportData.GetContent
            ' Starts from an empty report, or from the saved JSON when there is some.
            Dim registryReportData As New RegistryReportData()
            If Not String.IsNullOrEmpty(RegistryReportJson) Then
                registryReportData = (New JavaScriptSerializer()).Deserialize(Of RegistryReportData)(RegistryReportJson)
            End If

            ' The constructor's type code overrides any type stored in the saved JSON.
            registryReportData.ProcedureType = _selectedProcedureType
            ' Database defaults fill a text only when the field is empty and no JSON was saved at
            ' all, so after a save an edited or cleared text is kept.
            If String.IsNullOrEmpty(registryReportData.TotalReviewedClaim) AndAlso String.IsNullOrEmpty(RegistryReportJson) Then
                registryReportData.TotalReviewedClaim = CreditorClaimBO.GetTotalIncludeClaimCountByDate(_manProcId, DateTime.Now)
            End If

            ' Counts and sums below are recomputed on every call and overwrite saved values; a
            ' type code not listed here gets none of them.
            Select Case _selectedProcedureType
                Case "РИ"
                    If String.IsNullOrEmpty(registryReportData.NotificationCreditorsText) AndAlso String.IsNullOrEmpty(RegistryReportJson) Then registryReportData.NotificationCreditorsText = GetActionStatusText(_registryNotifyId)
                    registryReportData.CountCreditorsInclude = CreditorRegistryBO.GetIncludedCreditorCountByDate(_manProcId, Date.Now)
                Case "УД"
                    If String.IsNullOrEmpty(registryReportData.NotificationCreditorsText) AndAlso String.IsNullOrEmpty(RegistryReportJson) Then registryReportData.NotificationCreditorsText = GetActionStatusText(_mbNotifyId)
                    registryReportData.CountCreditorsInclude = CreditorRegistryBO.GetIncludedCreditorCountByDate(_manProcId, Date.Now)
                Case "РД"
                    If String.IsNullOrEmpty(registryReportData.NotificationCreditorsText) AndAlso String.IsNullOrEmpty(RegistryReportJson) Then registryReportData.NotificationCreditorsText = GetActionStatusText(_mbfsNotifyId)

                    ' For РД and Н the figures are taken as of the date of the first row the
                    ' creditors' assembly lookup returns; with no assembly, both stay 0.
                    Dim d1 As AssemblyDS = AssemblyBO.GetFirstDoneOrIncompleteAssembly(_manProcId, AssemblyType.Creditors)
                    Dim includedCount As Long = 0
                    Dim totalSumValue As Double = 0.0
                    If d1.Assembly.Count > 0 Then
                        Dim r As AssemblyDS.AssemblyRow = d1.Assembly(0)
                        includedCount = CreditorRegistryBO.GetIncludedCreditorCountByDate(_manProcId, r.assembly_date)
                        totalSumValue = CreditorRegistryBO.GetClaimSummByDateForReportNandRD(_manProcId, r.assembly_date)
                    End If
                    ' CountCreditorsInclude and TotalSum are string fields, so the numbers become
                    ' text here.
                    registryReportData.CountCreditorsInclude = includedCount.ToString()
                    registryReportData.TotalSum = totalSumValue

                Case "Н" ' "Наблюдение"
                    Dim notificationCreditorsText As String
                    ' Unlike the other types, the status text is always fetched, so that it can
                    ' fall back to a count sentence below.
                    notificationCreditorsText = GetActionStatusText(_creditorsMeetingNotifyId)
                    Dim d2 As AssemblyDS = AssemblyBO.GetFirstDoneOrIncompleteAssembly(_manProcId, AssemblyType.Creditors)
                    Dim c2 As Long = 0
                    Dim total2 As Double = 0.0
                    If d2.Assembly.Count > 0 Then
                        Dim r As AssemblyDS.AssemblyRow = d2.Assembly(0)
                        c2 = CreditorRegistryBO.GetIncludedCreditorCountByDate(_manProcId, r.assembly_date)
                        total2 = CreditorRegistryBO.GetClaimSummByDateForReportNandRD(_manProcId, r.assembly_date)
                    End If
                    ' When the lookup returned its untouched empty string, the text is built from
                    ' c2 through GetNumEnding; with no assembly that means a sentence with 0.
                    If notificationCreditorsText Is String.Empty Then notificationCreditorsText = String.Format(StringUtils.GetNumEnding(c2, New String() {"Уведомлен {0} кредитор", "Уведомлены {0} кредитора", "Уведомлены {0} кредиторов"}), c2)
                    If String.IsNullOrEmpty(registryReportData.NotificationCreditorsText) AndAlso String.IsNullOrEmpty(RegistryReportJson) Then registryReportData.NotificationCreditorsText = notificationCreditorsText
                    registryReportData.CountCreditorsInclude = c2.ToString()
                    registryReportData.TotalSum = CStr(total2)
                Case "КП" 'конкурсное производство
                    registryReportData.CountCreditorsInclude = CreditorRegistryBO.GetIncludedCreditorCountByDate(_manProcId, Date.Now)
                Case "ОД" 'Финансовое Оздоровление
                    registryReportData.CountCreditorsInclude = CreditorRegistryBO.GetIncludedCreditorCountByDate(_manProcId, Date.Now)
                ' ВУ takes both count and sum as of now, not as of an assembly date.
                Case "ВУ"
                    registryReportData.CountCreditorsInclude = CreditorRegistryBO.GetIncludedCreditorCountByDate(_manProcId, Date.Now)
                    registryReportData.TotalSum = CreditorRegistryBO.GetClaimSummByDateForReportNandRD(_manProcId, Date.Now)
            End Select

            Return JsonConvert.SerializeObject(registryReportData)

        End Function

        ''' <summary>
        ''' Takes the first action status row for this procedure and object id, and joins its short
        ''' done date and document body with one space, using whichever is present. With no row, or
        ''' neither value, it returns String.Empty untouched.
        ''' </summary>
        Public Function GetActionStatusText(objId As Guid) As String
            Dim resultTxt As String = String.Empty
            Dim sar As ActionStatusDS.ActionStatusRow = Nothing
            Dim sas As ActionStatusDS = ActionStatusBO.GetByID(_manProcId, objId)

            If sas.ActionStatus.Any Then sar = sas.ActionStatus(0)

            If sar IsNot Nothing Then

                If Not sar.Isdone_dateNull() Then resultTxt = sar.done_date.ToShortDateString()
                If Not String.IsNullOrEmpty(sar.document_body) Then
                    If Not String.IsNullOrEmpty(resultTxt) Then
                        resultTxt += " "
                    End If
                    resultTxt += sar.document_body
                End If
            End If
            Return resultTxt
        End Function

    End Class

End Namespace
