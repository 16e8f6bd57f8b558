' Runs a document-picker dialog. A caller builds it with a parent action ID, an anchor control and
' a mode, then shows it. On Load, the form takes its size from the mode and places itself next to
' the anchor. It then fills the list control with the parent action ID and the mode. When a
' document is picked, the form stores the chosen action and document IDs for the caller to read
' through ActionID and DocumentID, and closes with OK.
Imports System.Windows.Forms
Imports OBVEVO.Analytics

Namespace CreditorClaims
Partial Public Class DocumentLookupForm
    Public Sub New()
        Xceed.Grid.Licenser.LicenseKey = "XXXXX-XXXXX-XXXXX-XXXX"

        'Этот вызов используется конструктором форм Windows Form.
        InitializeComponent()

        'Добавьте все инициализирующие действия после вызова InitializeComponent().
        GoogleAnalytics.Instance().SendScreen(Text)

    End Sub

    ''' <summary>
    ''' Stays Guid.Empty unless a document was picked, for example when the form is closed with
    ''' Cancel.
    ''' </summary>
    Public ReadOnly Property ActionID() As System.Guid
        Get
            Return mActionID
        End Get
    End Property

    Public ReadOnly Property DocumentID() As System.Guid
        Get
            Return mDocumentID
        End Get
    End Property


    Private mActionID As Guid = Guid.Empty
    Private mDocumentID As Guid = Guid.Empty
    ''' <summary>
    ''' Width is half the working area; height is 90% for DocumentAdd or DocumentOpenBuilder and 30%
    ''' otherwise. For example, a 1920x1040 area gives 960x936 or 960x312.
    ''' </summary>
    Public Shared Function GetFormSize(ByVal mode As TemplateListControl.DocumentMode) As Size
        If mode = TemplateListControl.DocumentMode.DocumentAdd OrElse mode = TemplateListControl.DocumentMode.DocumentOpenBuilder Then
            Return New System.Drawing.Size(System.Convert.ToInt32(50 * SystemInformation.WorkingArea.Width / 100), System.Convert.ToInt32(90 * SystemInformation.WorkingArea.Height / 100))
        Else
            Return New System.Drawing.Size(System.Convert.ToInt32(50 * SystemInformation.WorkingArea.Width / 100), System.Convert.ToInt32(30 * SystemInformation.WorkingArea.Height / 100))
        End If
    End Function

    ''' <summary>
    ''' Me.New runs first, so the designer controls exist and the screen report is sent before these
    ''' fields are stored for Load.
    ''' </summary>
    Public Sub New(ByVal actionID As System.Guid, ByVal anchorControl As Control, Optional ByVal mode As TemplateListControl.DocumentMode = TemplateListControl.DocumentMode.DocumentAdd)
        Me.New()
        mParentActionID = actionID
        mDesignationId = mode
        mAnchorControl = anchorControl
    End Sub

    Private mParentActionID As System.Guid
    Private mDesignationId As TemplateListControl.DocumentMode = TemplateListControl.DocumentMode.DocumentAdd
    Private mAnchorControl As System.Windows.Forms.Control
    Private Sub fmTemplateLookupForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The size must be set before SetLocation, because placement and clamping read Height,
        ' Right and Bottom.
        Me.Size = GetFormSize(mDesignationId)
        SetLocation()
        Me.ctrlDocumentList.Initialize(mParentActionID, mDesignationId)
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Задает положение окна
    ''' </summary>
    Private Sub SetLocation()
        If mAnchorControl Is Nothing Then
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Else
            Select Case mDesignationId
                Case TemplateListControl.DocumentMode.DocumentAdd, TemplateListControl.DocumentMode.DocumentAssembly, TemplateListControl.DocumentMode.DocumentAssemblyBuilder
                    ' With an anchor 20 px high, this point is (40,20) in the anchor's
                    ' coordinates. The next line raises the form by its own height so that its
                    ' bottom edge sits there, opening the form above the anchor.
                    Dim locationPoint As System.Drawing.Point = mAnchorControl.PointToScreen(New System.Drawing.Point(mAnchorControl.Height * 2, mAnchorControl.Height))

                    Me.DesktopLocation = New System.Drawing.Point(locationPoint.X, locationPoint.Y - Me.Height)
                Case TemplateListControl.DocumentMode.DocumentOpen, TemplateListControl.DocumentMode.DocumentOpenBuilder
                    ' Open modes put the form's top-left corner 300 px right of the anchor's
                    ' top-left corner. Modes not listed keep the default location.
                    Me.DesktopLocation = mAnchorControl.PointToScreen(New System.Drawing.Point(300, 0))
            End Select
        End If
        ' For example, with X at 1500 and a width of 960 on a 1920-wide area, the width is cut to
        ' 420. If MinimumSize.Width is 600, WinForms keeps the width at 600 and the form is moved
        ' 180 px left.
        If Me.Right > SystemInformation.WorkingArea.Width Then
            Dim width As Integer = SystemInformation.WorkingArea.Width - Me.DesktopLocation.X
            Me.Width = width
            If width < Me.MinimumSize.Width Then
                Me.DesktopLocation = New System.Drawing.Point(Me.DesktopLocation.X - (Me.MinimumSize.Width - width), Me.DesktopLocation.Y)
            End If
        End If
        If Me.Bottom > SystemInformation.WorkingArea.Height Then
            Dim height As Integer = SystemInformation.WorkingArea.Height - Me.DesktopLocation.Y
            Me.Height = height
            If height < Me.MinimumSize.Height Then
                Me.DesktopLocation = New System.Drawing.Point(Me.DesktopLocation.X, Me.DesktopLocation.Y - (Me.MinimumSize.Height - height))
            End If
        End If
        ' Placing the form above the anchor can push it off the top of the screen, so it is pinned
        ' to 0.
        If Me.Top < 0 Then
            Me.DesktopLocation = New System.Drawing.Point(Me.DesktopLocation.X, 0)
        End If
    End Sub

    ''' <summary>
    ''' DialogResult is not set to OK, so ActionID and DocumentID keep their previous values.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    Private Sub btnEnter_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnEnter.Click
        ' Uses the list's current selection and goes through the same path as the list's own
        ' select event.
        SelectDocument(ctrlDocumentList.GetSelectedActionId(), ctrlDocumentList.GetSelectedDocumentId())
    End Sub

    Private Sub SelectDocument(ByVal actionId As System.Guid, ByVal documentId As System.Guid) Handles ctrlDocumentList.DocumentSelectEvent
        mActionID = actionId
        mDocumentID = documentId
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    'Константа для нормальной загловка окна (вне зависимости от фильтра).
    Private Const DefaultFormTitle As String = "Выбор документа"

    ''' <summary>
    ''' An empty filter restores the plain title; otherwise the filter text is shown in quotes after
    ''' it.
    ''' </summary>
    Private Sub ctrlDocumentList_FilterChange(ByVal newFilter As String) Handles ctrlDocumentList.FilterChange
        If newFilter = String.Empty Then
            Me.Text = DefaultFormTitle
        Else
            Me.Text = DefaultFormTitle & " – фильтр: «" & newFilter & "»"
        End If
    End Sub
End Class
End Namespace
