' Walks the user through exporting one procedure's data to an XML file in two panels: a checkbox
' panel for choosing the sections, then a progress panel. On Next, the form asks for a target path
' through a save dialog and builds an export setting from the checkboxes. It then creates a
' ProcedureExport, subscribes to its change events and starts it. Those events drive the progress
' bar and, on finish or error, relabel the cancel button "Закрыть". When the form closes, that
' label decides whether the export is cancelled and its file deleted, or the exporter is simply
' disposed. Load must fill m_StepPanels before ExportSaveDialog indexes it.
Imports System
Imports System.IO

Imports System.Windows.Forms

Imports System.Runtime.InteropServices
Imports OBVEVO.Interop.Controllers
Imports OBVEVO.Common.CS.Sys
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace OBVEVO.Interop
Public Class FormExportProcedure

    ''' <summary>
    ''' Хранит запись о работе модуля
    ''' </summary>
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(FormExportProcedure))

    Private m_Path As String
    Private m_nameProcedure As String = String.Empty 'Название процедуры
    Private m_procType As String = String.Empty 'Значение параметра определяет что за процедура. 
    Private ver As String

Public Sub New()
    MyBase.New()
    InitializeComponent()
End Sub

''' <summary>
''' Stays Nothing until an export is started; the Closing handler only acts when it is set.
''' </summary>
Dim m_export As ProcedureExport = Nothing

''' <summary>
''' Used by callers that know the procedure; the name and type feed the suggested file name, and the
''' IDs and version are passed to ProcedureExport.
''' </summary>
Public Sub New(ByVal procName As String, ByVal procType As String, ByVal managerProcID As Guid, ByVal deptorID As Guid, ByVal managerID As Guid, ByVal procID As Guid, ByVal version As String)
    MyBase.New()
    InitializeComponent()

    Me.m_nameProcedure = procName
    Me.m_procType = procType
    Me.m_managerID = managerID
    Me.m_deptorID = deptorID
    Me.m_manProcID = managerProcID
    Me.m_procedureID = procID
    Me.ver = version

End Sub

#Region "Components that are created manually"

    Public m_managerID As Guid
    Public m_deptorID As Guid
    Public m_manProcID As Guid
    Public m_procedureID As Guid

#End Region

    'Индекс текущего шага
    Protected m_CurrentStep As Integer = 0

    'Массив с панелями шагов 
    Protected m_StepPanels As New ArrayList()

    'Массив описаний шагов мастера
    Protected m_StepSubDescs() As String = {"", "Данные по процедуре загружаются в файл экспорта.", ""}

    ''' <summary>
    ''' Index 0 is the checkbox panel and index 1 the progress panel; ExportSaveDialog relies on
    ''' this order.
    ''' </summary>
    Private Sub FormExportProcedure_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_StepPanels.Add(Me.pnlWithCheckBox)
        m_StepPanels.Add(Me.pnlWithProgressbar)

        For Each Step1Panel As Panel In m_StepPanels
            Step1Panel.Visible = False
            Step1Panel.Enabled = False
        Next

        'Показ первой панели
        Dim [Step] As Panel = CType(m_StepPanels(0), Panel)
        [Step].Visible = True
        [Step].Enabled = True
        m_CurrentStep = 0

    End Sub

    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs) Handles btnNext.Click
        ExportSaveDialog()

    End Sub


    ''' <summary>
    ''' A cancel button still not labelled "Закрыть" means no end or error state was reported, so
    ''' the export is cancelled and its partial file removed.
    ''' </summary>
    Private Sub FormExportProcedure_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If m_export IsNot Nothing Then
                If btnCancel.Text <> "Закрыть" Then
                    m_export.ExportCancel(Me)
                    CancelExport()
                Else
                    m_export.Dispose()
                End If

            End If
        Catch ex As Exception
            log.Error(ex.Message, ex)
            Common.Alert.Warning(Me, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the file name as name_type_timestamp, e.g. a name with its double quotes stripped,
    ''' then the type, then 14 digits where each month, day, hour, minute and second part is
    ''' zero-padded, so month 3 becomes "03".
    ''' </summary>
    Public Shared Function ExportProcedureSaveFileDialog(ByVal nameProcedure As String, ByVal procedureType As String, Optional ByVal Title As String = "Экспорт данных по процедуре") As SaveFileDialog
        Dim dialog As New SaveFileDialog()

        nameProcedure = Replace(nameProcedure, Chr(34), "")
        Dim currentDateTime As DateTime = DateTime.Now
        Dim strDateTime As String = String.Format("{0}{1}{2}{3}{4}{5}", currentDateTime.Year, currentDateTime.Month.ToString.PadLeft(2, "0"c), currentDateTime.Day.ToString.PadLeft(2, "0"c), currentDateTime.Hour.ToString.PadLeft(2, "0"c), currentDateTime.Minute.ToString.PadLeft(2, "0"c), currentDateTime.Second.ToString.PadLeft(2, "0"c))
        dialog.FileName = String.Format("{0}_{1}_{2}", nameProcedure, procedureType, strDateTime)
        dialog.DefaultExt = "xml"
        dialog.Filter = "Файл xml |*.xml"
        dialog.RestoreDirectory = True
        dialog.Title = Title
        Return dialog
    End Function

    Public Sub ExportSaveDialog()

        ' If the user cancels this dialog, nothing changes and the wizard stays on the checkbox
        ' panel.
        Dim SaveDialog As SaveFileDialog = ExportProcedureSaveFileDialog(Me.m_nameProcedure, Me.m_procType, "Экспорт данных по процедуре")


        If SaveDialog.ShowDialog() = DialogResult.OK Then
            m_Path = SaveDialog.FileName


            ' Notes are never exported alone: with none of the six data sections chosen, the notes
            ' box is cleared too.
            If Not checkBoxMassa.Checked AndAlso Not checkBoxCurrentRequest.Checked AndAlso Not checkBoxFinAnaliz.Checked AndAlso Not checkBoxIncome.Checked AndAlso Not checkBoxRegistryCreditor.Checked AndAlso Not checkBoxMail.Checked Then
                checkBoxNote.Checked = False
            End If

            For Each Step1Panel As Panel In m_StepPanels
                Step1Panel.Visible = False
                Step1Panel.Enabled = False
            Next

            'Показ панели с ходом экспорта
            Dim [Step] As Panel = CType(m_StepPanels(1), Panel)
            [Step].Visible = True
            [Step].Enabled = True
            m_CurrentStep = 1
            Me.btnNext.Visible = False
            Me.lblStepDesc.Text = "Создание файла"
            Me.lblSubStepDesc.Text = m_StepSubDescs(1)

            Try
                ' m_CurrentStep was just set to 1, so only the Case 1 branch runs here.
                Select Case Me.m_CurrentStep
                    Case 0

                    Case 1
                        Dim setting As ExportProcedureSetting = ExportImportProcedureController.GetExportProcedureSetting(checkBoxNote.Checked, checkBoxCurrentRequest.Checked, checkBoxRegistryCreditor.Checked, checkBoxFinAnaliz.Checked, checkBoxMassa.Checked, checkBoxIncome.Checked, checkBoxMail.Checked)
                        ' The last argument comes from DeptorBO.IsBuilder applied to the first
                        ' debtor row returned for m_deptorID.
                        m_export = New ProcedureExport(m_manProcID, m_deptorID, m_procedureID, m_Path, ver, setting, DeptorBO.IsBuilder(DeptorBO.GetById(m_deptorID).Deptor(0)))
                        ' The handler is attached before Export() so that change notifications
                        ' raised during the export reach the form.
                        AddHandler m_export.ProcArgs.Change, AddressOf FormExportChange
                        m_export.Export()
                End Select
            Catch ex As Exception

                ' A failure while setting up or starting the export is shown to the user but not
                ' logged, unlike failures in the Closing handler.
                Common.Alert.Warning(Me, ex.Message)

            End Try

        End If
    End Sub


    Private Sub linkSelectAll_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkSelectAll.LinkClicked
        checkBoxCurrentRequest.Checked = True
        checkBoxFinAnaliz.Checked = True
        checkBoxIncome.Checked = True
        checkBoxMassa.Checked = True
        checkBoxNote.Checked = True
        checkBoxRegistryCreditor.Checked = True
        checkBoxMail.Checked = True

    End Sub

    Private Sub linkUnselectAll_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkUnselectAll.LinkClicked
        checkBoxCurrentRequest.Checked = False
        checkBoxFinAnaliz.Checked = False
        checkBoxIncome.Checked = False
        checkBoxMassa.Checked = False
        checkBoxNote.Checked = False
        checkBoxRegistryCreditor.Checked = False
        checkBoxMail.Checked = False
    End Sub

    ''' <summary>
    ''' Removes the file at the chosen path. It is called from Closing after the exporter has been
    ''' told to cancel.
    ''' </summary>
    Public Sub CancelExport()
        If (m_Path.Equals(String.Empty)) = False Then
            Dim dirInfo As DirectoryInfo = New DirectoryInfo(m_Path)
            File.Delete(m_Path)
        End If
    End Sub

    ''' <summary>
    ''' Handles progress and state notifications from the running export; Position and Count come
    ''' from the event arguments.
    ''' </summary>
    Private Sub FormExportChange(sender As Object, e As ThreadProcEventArgs)
        ' Position is raised to at least Count, e.g. Position 3 with Count 10 becomes 10, before
        ' it is applied to the bar.
        If e.Position < e.Count Then
            e.Position = e.Count
        End If

        ' The value is clamped to the bar's Maximum so assigning it stays in range.
        If e.Position <= Me.ProgressBar.Maximum Then
            Me.ProgressBar.Value = e.Position
        Else
            Me.ProgressBar.Value = Me.ProgressBar.Maximum
        End If

        Select Case e.State
            Case State.ErrorProcess
                Me.ProgressBar.Value = Me.ProgressBar.Maximum
                Me.lblInfo.Text = "Экспорт завершился с ошибкой"
                Me.btnCancel.Enabled = True
                ' Relabeling to "Закрыть" is what tells the Closing handler to dispose rather than
                ' cancel and delete.
                Me.btnCancel.Text = "Закрыть"
                Me.btnNext.Enabled = False

                If Not String.IsNullOrEmpty(e.Message) Then
                    Common.Alert.Warning(Me, String.Format("Произошла ошибка во время экспорта процедуры. Причина - ""{0}"".", e.Message))
                End If

            Case State.EndProcess
                Me.ProgressBar.Value = Me.ProgressBar.Maximum
                Me.lblInfo.Text = "Экспорт успешно завершен"
                ' Same relabeling on success, so closing after a finished export keeps the file.
                Me.btnCancel.Text = "Закрыть"
                Me.btnCancel.Enabled = True
                Me.btnNext.Enabled = False

        End Select

    End Sub


End Class
End Namespace
