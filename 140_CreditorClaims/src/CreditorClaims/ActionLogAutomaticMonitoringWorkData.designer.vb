Namespace CreditorClaims
Public Class SectionNavigator
    Inherits Object

    Private Shared _instance As New SectionNavigator 'Холдер экземпляра класса

    Friend ProcedureForm As ActionTemplateForm = Nothing
    Friend ProcedureDialog As TemplateListForm = Nothing

    Public Controller As MainController

    Public Shared ReadOnly Property Instance() As SectionNavigator
        Get
            Return _instance
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub SetController(ByVal amaController As MainController)

        If TypeOf amaController.View Is MainForm2 Then
            Me.Controller = amaController
        End If

    End Sub

    ''' <summary>
    ''' Переход к разделу, выбранному в текущем состоянии
    ''' </summary>
    Public Sub NavigateToSection()

        Dim state As WorkspaceState = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
        Dim templateState As TemplateState2 = TryCast(state, TemplateState2)

        If TypeOf (templateState) Is TemplateState2 Then

            Select Case Controller.AMAState.CurrentSection

                Case "ActionSection"
                    ActionController.CreateInstance(Controller.View)

                Case "ContactSection"
                    ContactController.Initialize(Controller.View)

                Case "ContactSectionByType"
                    ContactController.Initialize(Controller.View)

                Case "ContactSectionByProcedure"
                    ContactController.Initialize(Controller.View)

                Case "ActionNameSection"
                    ActionController.CreateInstance(Controller.View)

                Case "ActionGroupSection"
                    ActionDocumentController.Create(Controller.View)

                Case "RegistrySection"
                    RegistryClaimController2.Initialize(Controller.View)

                Case "RegistryClaimSection"
                    RegistryClaimController2.Initialize(Controller.View)

                Case "RegistryCreditorSection"
                    RegistryCreditorController.Initialize(Controller.View)

                Case "MailSection"
                    MailController.Initialize(Controller.View)

                Case "MailInSection"
                    MailInController.Initialize(Controller.View)

                Case "MailOutSection"
                    Global.App.Tuples.MailOutController2.Initialize(Controller.View)

                Case "MailRegistrySection"
                    Global.Collections.MailRegistryController.CreateInstance(Controller.View)

                Case "MailAgreementSection"
                    MailAgreementController.Initialize(Controller.View)

                Case "MailOrderSection"
                    MailOrderController.Initialize(Controller.View)

                Case "MailOtherSection"
                    MailOtherController.Initialize(Controller.View)

                Case "MassaSection"

                    Dim dsType As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(state.ManProcId)
                    If dsType.ManagerProcedure.Count > 0 AndAlso (dsType.ManagerProcedure(0).procedure_id.Equals(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring)) OrElse dsType.ManagerProcedure(0).p_parent_id.Equals(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring)) OrElse _
                        dsType.ManagerProcedure(0).procedure_id.Equals(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization)) OrElse dsType.ManagerProcedure(0).p_parent_id.Equals(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization))) Then
                        PersonalItemController.CreateInstance(Controller.View)
                    Else
                        EstateController.Initialize(Controller.View)
                    End If


                Case "MassaAllSectionByGroup"

                        EstateController.Initialize(Controller.View)

                Case "MassaAllSectionByList"
                        EstateController.Initialize(Controller.View)

                Case "MassaDeptorsPropertySection"
                        DebtorsPropertyController.CreateInstance(Controller.View)

                Case "FASection"
                        FinancialAnalysisController.CreateInstance(Controller.View)

                Case "AccountingSection"
                        AccountingController.CreateInstance(Controller.View)

                Case "AccountingSummarySection"
                        AccountingAllController2.CreateInstance(Controller.View)

                Case "AccountingAllSection"
                        AccountingAllController.CreateInstance(Controller.View)

                Case "AccountingIncomeSection"
                        AccountingIncomeController.CreateInstance(Controller.View)

                Case "AccountingOutcomeSection"
                        AccountingOutcomeController.CreateInstance(Controller.View)

                Case "AssemblySection"
                        AssemblyController.Show(Controller.View)

                Case "AnalyticsSection"
                        AnalyticsController.CreateInstance(Controller.View)

                Case "AnalyticsCardIndex"
                        AnalyticsController.CreateInstance(Controller.View)

                Case "AnalyticsProfile"
                        AnalyticsController.CreateInstance(Controller.View)

                Case "AnalyticsRequestHistoryWEB"
                        AnalyticsController.CreateInstance(Controller.View)

                Case "PersonalItemList"
                        PersonalItemController.CreateInstance(Controller.View)

                Case "Auction"
                        AuctionController.CreateInstance(Controller.View)

                    Case "Auction2"
                        OBVEVO.Auction2Controller.Init(Controller.View)

                    Case "CashOperationsSection"
                        AccountingController.CreateInstance(Controller.View)

                Case "AssemblyCreditorSection", "«Перейти в раздел электронных собраний кредиторов»"
                        AssemblyController.Show(Controller.View)

                Case "AssemblyCommitteeCreditorSection"
                        AssemblyController.Show(Controller.View)

                Case "AssemblyDevelopers"
                        AssemblyController.Show(Controller.View)

                Case "AssemblyWorkerSection"
                        AssemblyController.Show(Controller.View)

                Case "Scheduller"
                        Global.App.Tuples.SchedullerController.Create(Controller.View)

                Case "RegistryClaimCurSection"
                        RegistryClaimController.CreateInstance(Controller.View)

                Case "RegistryCreditorCurSection"
                        RegistryCreditorCurController.CreateInstance(Controller.View)

                Case "RegistryClaimBuildingsSection"
                        RegistryClaimsController.CreateInstance(Controller.View)

                Case "RegistryCreditorBuildingsSection"
                        RegistryCreditorBuildingsController.CreateInstance(Controller.View)

                Case "RegistryObjectBuildingsSection"
                        BuildingsController.CreateInstance(Controller.View)
            End Select

        End If
    End Sub

    ''' <summary>
    ''' создание и вызов формы
    ''' </summary>
    Public Sub ShowProcedureForm()
        If Me.ProcedureForm Is Nothing Then
            Me.ProcedureForm = New ActionTemplateForm
            Me.ProcedureForm.Show()
        Else
            If Me.ProcedureForm.WindowState = FormWindowState.Minimized Then
                Me.ProcedureForm.WindowState = FormWindowState.Normal
            End If
            Me.ProcedureForm.[Select]()
        End If
    End Sub

    ''' <summary>
    ''' создание и вызов диалога
    ''' </summary>
    Public Sub ShowProcedureDialog()
        If Me.ProcedureDialog Is Nothing Then
            Me.ProcedureDialog = New TemplateListForm
            Me.ProcedureDialog.ShowDialog()
        Else

            If Me.ProcedureDialog.WindowState = FormWindowState.Minimized Then
                Me.ProcedureDialog.WindowState = FormWindowState.Normal
            End If
            Me.ProcedureDialog.[Select]()

        End If
    End Sub

    ''' <summary>
    ''' закрытие открытых форм
    ''' </summary>
    Public Sub CloseAll()
        If Not Me.ProcedureDialog Is Nothing Then
            Me.ProcedureDialog.Close()
        End If
        If Not Me.ProcedureForm Is Nothing Then
            Me.ProcedureForm.Close()
        End If
    End Sub


End Class

Public Class FileTypeIconViewer
    Implements Xceed.Grid.ICellViewer   ' GridCellImageViewer

    Dim jpg As Image = Nothing
    Dim gif As Image = Nothing
    Dim bmp As Image = Nothing

    Public Sub New(ByVal jpg As Image, ByVal gif As Image, ByVal bmp As Image)
        Me.jpg = jpg
        Me.gif = gif
        Me.bmp = bmp
    End Sub

    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        Return jpg.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return jpg.Width
    End Function

    Public Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
        If TypeOf (cell.Value) Is String Then
            If cell.Value.ToString = "word" Then
                e.Graphics.DrawImage(jpg, 2, e.DisplayRectangle.Y, jpg.Width, e.DisplayRectangle.Height)
            End If
            If cell.Value.ToString = "excel" Then
                e.Graphics.DrawImage(gif, 2, e.DisplayRectangle.Y, gif.Width, e.DisplayRectangle.Height)
            End If
            If cell.Value.ToString = "system" Then
                e.Graphics.DrawImage(bmp, 2, e.DisplayRectangle.Y, bmp.Width, e.DisplayRectangle.Height)
            End If
            Return True
        End If

        Return False
    End Function

End Class

Public Class TemplateStatusCellViewer
    Implements Xceed.Grid.ICellViewer   ' GridCellImageViewer

    Dim statusToolTip As New ToolTip
    Dim check As Image = Nothing
    Dim cross As Image = Nothing

    Public Sub New()
        Me.check = OBVEVO.UIBase.IconList.GetImage("file-D.gif")
        Me.cross = OBVEVO.UIBase.IconList.GetImage("file-F.gif")
    End Sub


    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        RemoveHandler CType(cell, Xceed.Grid.VisualGridElement).MouseEnter, AddressOf Cell_MouseEnter
        RemoveHandler CType(cell, Xceed.Grid.VisualGridElement).MouseLeave, AddressOf Cell_MouseLeave
        AddHandler CType(cell, Xceed.Grid.VisualGridElement).MouseEnter, AddressOf Cell_MouseEnter
        AddHandler CType(cell, Xceed.Grid.VisualGridElement).MouseLeave, AddressOf Cell_MouseLeave
        Return check.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return check.Width
    End Function

    Public Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
        If TypeOf (cell.Value) Is String Then
            If cell.Value.ToString = "ok" Then
                e.Graphics.DrawImage(check, 2, e.DisplayRectangle.Y, check.Width, e.DisplayRectangle.Height)
            End If

            If cell.Value.ToString = "error" Or cell.Value.ToString = "blankerror" Or cell.Value.ToString = "doubleerror" Then
                e.Graphics.DrawImage(cross, 2, e.DisplayRectangle.Y, cross.Width, e.DisplayRectangle.Height)
            End If
            Return True
        End If
        Return False
    End Function

    Private Sub Cell_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If CType(sender, Xceed.Grid.Cell).Value.ToString = "ok" Then
            statusToolTip.SetToolTip(CType(CType(sender, Xceed.Grid.Cell), Xceed.Grid.GridElement).GridControl, "Шаблон найден")
            statusToolTip.Active = True
        End If
        If CType(sender, Xceed.Grid.Cell).Value.ToString = "error" Then
            statusToolTip.SetToolTip(CType(CType(sender, Xceed.Grid.Cell), Xceed.Grid.GridElement).GridControl, "Шаблон не найден на диске")
            statusToolTip.Active = True
        End If
        If CType(sender, Xceed.Grid.Cell).Value.ToString = "blankerror" Then
            statusToolTip.SetToolTip(CType(CType(sender, Xceed.Grid.Cell), Xceed.Grid.GridElement).GridControl, "Шаблон бланка документа не найден на диске")
            statusToolTip.Active = True
        End If
        If CType(sender, Xceed.Grid.Cell).Value.ToString = "doubleerror" Then
            statusToolTip.SetToolTip(CType(CType(sender, Xceed.Grid.Cell), Xceed.Grid.GridElement).GridControl, "Шаблоны документа и его бланка не найдены на диске")
            statusToolTip.Active = True
        End If
    End Sub
    Private Sub Cell_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        statusToolTip.Active = False
    End Sub
End Class
End Namespace
