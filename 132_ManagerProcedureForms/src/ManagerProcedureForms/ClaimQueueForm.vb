' Presents a dialog where the user first picks a claim type in a combo box and then clicks one
' queue/part link, which records a queue number and a part number and closes the dialog with OK.
' The caller passes a builder-debtor flag to the constructor. That flag decides whether the
' fourth-queue row exists and which number the third-queue links yield. Every combo change
' re-applies link enablement. The caller reads GetSelectedQueue, GetSelectedPart and
' GetSelectedClaimType after the dialog returns.
Namespace ManagerProcedureForms
Partial Public Class ClaimQueueForm

    Enum ClaimType
        Regular
        OutOfRegister
        PriorLiquidationQuota
    End Enum

    ''' <summary>
    ''' This text serves twice: as the display name of PriorLiquidationQuota in ClaimTypes, and as
    ''' the third-queue label caption that SetBlockedElements swaps in.
    ''' </summary>
    Private Const DictionaryTextClaimTypeThirdQualifierPriorLiquidationQuota As String = "Перед ликвидационной квотой"
    Private Const DictionaryTextClaimTypeThirdQualifierMainPart As String = "Третья очередь"

    Private _isBuilderDebtor As Boolean
    Private ReadOnly Property IsBuilderDebtor As Boolean
        Get
            Return _isBuilderDebtor
        End Get
    End Property

    ''' <summary>
    ''' The dictionary is built lazily on first read. GetSelectedClaimType casts the combo's
    ''' SelectedValue straight to ClaimType, so the combo must expose these keys as its values.
    ''' </summary>
    Private _claimTypes As Dictionary(Of ClaimType, String)
    Private ReadOnly Property ClaimTypes As Dictionary(Of ClaimType, String)
        Get
            If _claimTypes Is Nothing Then
                _claimTypes = New Dictionary(Of ClaimType, String) From {
                    {ClaimType.Regular, "В реестр требований кредиторов"},
                    {ClaimType.OutOfRegister, "За реестр"},
                    {ClaimType.PriorLiquidationQuota, DictionaryTextClaimTypeThirdQualifierPriorLiquidationQuota}
                }
            End If

            Return _claimTypes
        End Get
    End Property

    ''' <summary>
    ''' Both selections stay 0 until a link is clicked, so they are meaningful only after the dialog
    ''' returns OK.
    ''' </summary>
    Private _selectedQueue As Byte
    Public ReadOnly Property GetSelectedQueue As Byte
        Get
            Return _selectedQueue
        End Get
    End Property

    Private _selectedPart As Byte
    Public ReadOnly Property GetSelectedPart As Byte
        Get
            Return _selectedPart
        End Get
    End Property

    Public ReadOnly Property GetSelectedClaimType As ClaimType
        Get
            Return CType(cmbClaimType.SelectedValue, ClaimType)
        End Get
    End Property

    ''' <summary>
    ''' The constructor is private so every instance is created through the public overload and gets
    ''' the builder-debtor flag.
    ''' </summary>
    Private Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' For a non-builder debtor, the fourth-queue row is hidden and disabled once here.
    ''' SetBlockedElements touches that row only when the flag is set, so it stays off.
    ''' </summary>
    Public Sub New(builderDebtor As Boolean)
        Me.New
        _isBuilderDebtor = builderDebtor
        If Not IsBuilderDebtor Then
            SetComponentsDebtor()
        End If
    End Sub

    ''' <summary>
    ''' PriorLiquidationQuota disables the first, second and (builder only) fourth-queue links and
    ''' renames the third-queue label. Any other type re-enables them and restores the main-part
    ''' caption. Third-queue links stay enabled for every type.
    ''' </summary>
    Private Sub SetBlockedElements()
        linkQ1P1.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
        linkQ2P1.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
        lblQueue3.Text = If(GetSelectedClaimType = ClaimType.PriorLiquidationQuota, DictionaryTextClaimTypeThirdQualifierPriorLiquidationQuota, DictionaryTextClaimTypeThirdQualifierMainPart)

        If IsBuilderDebtor Then
            linkQ4P1.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
            linkQ4P2.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
            linkQ4P3.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
            linkQ4P4.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
        End If
    End Sub

    Private Sub SetComponentsDebtor()
        lblQueue4.Visible = False
        lblQueue4.Enabled = False
        linkQ4P1.Visible = False
        linkQ4P1.Enabled = False
        linkQ4P2.Visible = False
        linkQ4P2.Enabled = False
        linkQ4P3.Visible = False
        linkQ4P3.Enabled = False
        linkQ4P4.Visible = False
        linkQ4P4.Enabled = False
    End Sub

    ''' <summary>
    ''' PriorLiquidationQuota yields 50 for any link, before identity is checked. Otherwise a
    ''' third-queue link gives 10 (builder) or 3 (non-builder) for Regular, and 43 for
    ''' OutOfRegister. An unrecognised link gives 0.
    ''' </summary>
    Private Overloads Function GetClaimQueue(link As LinkLabel) As Byte

        If GetSelectedClaimType = ClaimType.PriorLiquidationQuota Then
            Return 50
        End If

        Select Case True
            Case link Is linkQ1P1
                Return If(GetSelectedClaimType = ClaimType.Regular, 1, 41)
            Case link Is linkQ2P1
                Return If(GetSelectedClaimType = ClaimType.Regular, 2, 42)
            Case link Is linkQ3P1 OrElse link Is linkQ3P2 OrElse link Is linkQ3P3 OrElse link Is linkQ3P4
                Return If(GetSelectedClaimType = ClaimType.Regular, If(IsBuilderDebtor, 10, 3), 43)
            Case link Is linkQ4P1 OrElse link Is linkQ4P2 OrElse link Is linkQ4P3 OrElse link Is linkQ4P4
                Return If(GetSelectedClaimType = ClaimType.Regular, 3, 44)
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' The part is the column number 1 to 4 for third- and fourth-queue links. First- and
    ''' second-queue links fall to Else and get 1.
    ''' </summary>
    Private Overloads Function GetClaimPart(link As LinkLabel) As Byte
        Select Case True
            Case link Is linkQ3P1 OrElse link Is linkQ4P1
                Return 1
            Case link Is linkQ3P2 OrElse link Is linkQ4P2
                Return 2
            Case link Is linkQ3P3 OrElse link Is linkQ4P3
                Return 3
            Case link Is linkQ3P4 OrElse link Is linkQ4P4
                Return 4
            Case Else
                Return 1
        End Select
    End Function

    ''' <summary>
    ''' Regular is selected explicitly as the starting claim type.
    ''' </summary>
    Private Overloads Sub ClaimQueueForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cmbClaimType.DataSource = New BindingSource(ClaimTypes, Nothing)
        cmbClaimType.SelectedValue = ClaimType.Regular
    End Sub

    Private Overloads Sub cmbClaimType_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbClaimType.SelectedValueChanged
        SetBlockedElements()
    End Sub

    ''' <summary>
    ''' The sender is typed as LinkLabel, which works because only LinkLabel events are wired here.
    ''' The queue is computed from the claim type current at click time. Setting DialogResult ends a
    ''' modal ShowDialog call.
    ''' </summary>
    Private Overloads Sub linkPart_LinkClicked(link As LinkLabel, e As LinkLabelLinkClickedEventArgs) Handles linkQ4P4.LinkClicked, linkQ4P3.LinkClicked, linkQ4P2.LinkClicked, linkQ4P1.LinkClicked, linkQ3P4.LinkClicked, linkQ3P3.LinkClicked, linkQ3P2.LinkClicked, linkQ3P1.LinkClicked, linkQ2P1.LinkClicked, linkQ1P1.LinkClicked
        _selectedQueue = GetClaimQueue(link)
        _selectedPart = GetClaimPart(link)
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
