' Switches the template window between its procedure-template and action-template sections. A
' section key sent as a command code sets the current section and installs a new controller and
' grid view. It then sets the toolbar's visibility and shows the view: it hooks selection changes,
' toggles the navigation panel, swaps the grid into the bottom-right panel, loads data and updates
' the procedure name. Other codes go to the base controller, under a wait cursor, with errors
' shown in a box.
Imports OBVEVO.UIBase
Imports OBVEVO.Common

Namespace ManagerProcedureForms

    Public Class SectionController
        Inherits MainController

        ''' <summary>
        ''' Hides the base property to return the state typed as TemplateFormState. The cast throws
        ''' if the view holds another state type.
        ''' </summary>
        Public Shadows ReadOnly Property AMAState As TemplateFormState
            Get
                Return DirectCast(View.State, TemplateFormState)
            End Get
        End Property

        Public Sub New(view As IView)
            MyBase.New(view)
            AMABaseController.m_Inst = Me
        End Sub

        ''' <summary>
        ''' Every code is enabled, so the guard in DoCommand never returns early.
        ''' </summary>
        Public Overrides Function EnabledCommand(code As String) As Boolean
            Return True
        End Function

        Public Overrides Sub DoCommand(code As String)
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                If Not EnabledCommand(code) Then
                    Return
                End If

                Select Case code
                    Case SectionKeys.ProcedureSectionKey
                        ShowProcedureTemplates()
                    Case SectionKeys.ActionSectionKey
                        ShowActionTemplates()
                    Case Else
                        MyBase.DoCommand(code)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

        Public Sub ShowProcedureTemplates()
            AMAState.CurrentSection = SectionKeys.ProcedureSectionKey
            AMABaseController.m_Inst = New ProcedureTemplateController(View)
            AMAState.ContentView = New ProcedureTemplateGrid()

            AMAState.FormActionTemplate.toolbarMain.Visible = False

            ShowCurrentFormView()
        End Sub

        ''' <summary>
        ''' Replacing m_Inst routes later commands to the new section controller. The procedure list
        ''' is filled before the view is shown, so the name update and data load see a valid
        ''' ProcedureID.
        ''' </summary>
        Public Sub ShowActionTemplates()
            AMAState.CurrentSection = SectionKeys.ActionSectionKey
            AMABaseController.m_Inst = New ActionTemplateController(View)
            AMAState.ContentView = New ActionTemplateGrid()

            AMAState.FormActionTemplate.toolbarMain.Visible = True
            AMABaseController.m_Inst.DoCommand("FillProcedureList")
            ShowCurrentFormView()
        End Sub

        Private Sub ShowCurrentFormView()
            AddHandler AMAState.GridContentView.ChangedSelectedRows, AddressOf FormView_ChangedSelectedRows
            ApplyColumnSettings()
            ShowContent(AMAState.ContentView)
            AMAState.FormActionTemplate.UpdateProcedureName()
            OnLoaded()
        End Sub

        Private Sub ShowContent(contentView As BaseContentView)
            ' The old controls are copied to an array before Clear, so they can be disposed once
            ' they are out of the collection. An empty panel gives a zero-length array.
            Dim oldControls(AMAState.FormActionTemplate.pnlRightBottom.Controls.Count - 1) As Control
            AMAState.FormActionTemplate.pnlRightBottom.Controls.CopyTo(oldControls, 0)
            AMAState.FormActionTemplate.pnlRightBottom.Controls.Clear()
            For Each oldControl As Control In oldControls
                oldControl.Dispose()
            Next
            AMAState.FormActionTemplate.pnlRightBottom.Controls.Add(DirectCast(contentView, Control))
            contentView.Dock = DockStyle.Fill
            contentView.LoadData()
        End Sub

        Protected Sub ApplyColumnSettings()
            MenuDialogHelpers.ToggleNavigationPanel(AMAState)
        End Sub

        Protected Sub OnLoaded()
        End Sub

        Private Sub DoCheckStatus()
        End Sub

        Private Sub FormView_ChangedSelectedRows()
            DoCheckStatus()
        End Sub
    End Class

End Namespace
