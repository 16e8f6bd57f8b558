' A dialog for choosing a claim type in a combo box and then a queue and part by clicking one of
' the link labels. The constructor's builder-debtor flag decides whether the fourth-queue links
' are hidden. Changing the claim type enables or disables links and retitles the third-queue
' label. A click turns the current claim type and the clicked link into numeric queue and part
' codes, stores them, and sets DialogResult to OK. The caller can then read the codes through
' GetSelectedQueue, GetSelectedPart and GetSelectedClaimType.
Namespace CreditorClaims
Public Class ClaimQueueSelectionForm

    Public Enum ClaimType As Integer
        Regular
        OutOfRegister
        PriorLiquidationQuota
    End Enum

    Private Const QUEUE_3_NAME As String = "Третья очередь"
    Private Const QUEUE_PRIOR_LIQUIDATION_QUOTA_NAME As String = "Перед ликвидационной квотой"
    Private IsBuilderDebtor As Boolean
    ''' <summary>
    ''' Created on first read of ClaimTypes. Its keys are the enum values the combo box holds.
    ''' </summary>
    Private m_claimTypes As Dictionary(Of ClaimType, String)
    ''' <summary>
    ''' Both codes stay 0 until a link is clicked, so a caller that reads them after the dialog
    ''' closes without a click gets 0.
    ''' </summary>
    Private m_selectedQueue As Byte = 0
    Private m_selectedPart As Byte = 0



    Private ReadOnly Property ClaimTypes() As Dictionary(Of ClaimType, String)
        Get
            If m_claimTypes Is Nothing Then
                m_claimTypes = New Dictionary(Of ClaimType, String)() From
                    {
                     {ClaimType.Regular, "В реестр требований кредиторов"},
                     {ClaimType.OutOfRegister, "За реестр"},
                     {ClaimType.PriorLiquidationQuota, "Перед ликвидационной квотой"}
                }
            End If

            Return m_claimTypes
        End Get
    End Property

    Public ReadOnly Property GetSelectedQueue() As Byte
        Get
            Return m_selectedQueue
        End Get
    End Property

    Public ReadOnly Property GetSelectedPart() As Byte
        Get
            Return m_selectedPart
        End Get
    End Property

    ''' <summary>
    ''' Read live from the combo box on each call, not captured when a link is clicked.
    ''' </summary>
    Public ReadOnly Property GetSelectedClaimType() As ClaimType
        Get
            Return cmbClaimType.SelectedValue
        End Get
    End Property

    ''' <summary>
    ''' Private, so every instance has to be built through the builderDebtor overload.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal builderDebtor As Boolean)
        Me.New()
        IsBuilderDebtor = builderDebtor
        ' Hiding happens only here. SetLinkQueueAndPartVisibility touches the fourth-queue links
        ' only for a builder debtor, so otherwise they stay hidden and disabled.
        If Not IsBuilderDebtor Then
            HideQueuePart4()
        End If
    End Sub

#Region " Private functions "

    Private Sub SetLinkQueueAndPartVisibility()
        ' Under PriorLiquidationQuota the third-queue links are never disabled, so they are the
        ' only clickable ones.
        Me.linkQ1P1.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
        Me.linkQ2P1.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
        Me.lblQueue3.Text = If(GetSelectedClaimType = ClaimType.PriorLiquidationQuota, QUEUE_PRIOR_LIQUIDATION_QUOTA_NAME, QUEUE_3_NAME)

        If IsBuilderDebtor Then
            Me.linkQ4P1.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
            Me.linkQ4P2.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
            Me.linkQ4P3.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
            Me.linkQ4P4.Enabled = GetSelectedClaimType <> ClaimType.PriorLiquidationQuota
        End If
    End Sub

    Private Sub HideQueuePart4()
        Me.lblQueue4.Visible = False
        Me.lblQueue4.Enabled = False

        Me.linkQ4P1.Visible = False
        Me.linkQ4P1.Enabled = False
        Me.linkQ4P2.Visible = False
        Me.linkQ4P2.Enabled = False
        Me.linkQ4P3.Visible = False
        Me.linkQ4P3.Enabled = False
        Me.linkQ4P4.Visible = False
        Me.linkQ4P4.Enabled = False
    End Sub

    Private Function ComputeSelectedQueue(ByVal clickedLink As LinkLabel) As Byte
        ' PriorLiquidationQuota yields 50 whichever link was clicked.
        If GetSelectedClaimType = ClaimType.PriorLiquidationQuota Then
            Return 50
        End If

        Select Case True
            Case clickedLink Is linkQ1P1
                ' Regular gives 1 or 2. Any other type reaching here (OutOfRegister) adds 40, so
                ' linkQ2P1 under OutOfRegister gives 42.
                Return If(GetSelectedClaimType = ClaimType.Regular, 1, 41)
            Case clickedLink Is linkQ2P1
                Return If(GetSelectedClaimType = ClaimType.Regular, 2, 42)
            Case clickedLink Is linkQ3P1, clickedLink Is linkQ3P2, clickedLink Is linkQ3P3, clickedLink Is linkQ3P4
                If GetSelectedClaimType = ClaimType.Regular Then
                    ' A Regular third-queue click gives 10 for a builder debtor and 3 otherwise. A
                    ' Regular fourth-queue click also gives 3.
                    Return If(IsBuilderDebtor, 10, 3)
                Else
                    Return 43
                End If
            Case clickedLink Is linkQ4P1, clickedLink Is linkQ4P2, clickedLink Is linkQ4P3, clickedLink Is linkQ4P4
                Return If(GetSelectedClaimType = ClaimType.Regular, 3, 44)
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' The part is the P-number of a third- or fourth-queue link, so linkQ4P3 gives 3. linkQ1P1,
    ''' linkQ2P1 and any other sender fall to 1.
    ''' </summary>
    Private Function ComputeSelectedPart(ByVal clickedLink As LinkLabel) As Byte
        Select Case True
            Case clickedLink Is linkQ3P1, clickedLink Is linkQ4P1
                Return 1
            Case clickedLink Is linkQ3P2, clickedLink Is linkQ4P2
                Return 2
            Case clickedLink Is linkQ3P3, clickedLink Is linkQ4P3
                Return 3
            Case clickedLink Is linkQ3P4, clickedLink Is linkQ4P4
                Return 4
            Case Else
                Return 1
        End Select
    End Function

#End Region

#Region " Handlers "

    Private Sub FormSelectQueueAndPart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.cmbClaimType.DataSource = New BindingSource(ClaimTypes, Nothing)
        ' Makes Regular the starting type. The SelectedValueChanged handler applies the matching
        ' link states whenever the value changes.
        Me.cmbClaimType.SelectedValue = ClaimType.Regular
    End Sub

    Private Sub cmbClaimType_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbClaimType.SelectedValueChanged
        SetLinkQueueAndPartVisibility()
    End Sub
    Private Sub Click_LinkLabel(ByVal sender As LinkLabel, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkQ1P1.LinkClicked, linkQ2P1.LinkClicked, linkQ3P1.LinkClicked, linkQ3P2.LinkClicked, linkQ3P3.LinkClicked, linkQ3P4.LinkClicked,
    linkQ4P1.LinkClicked, linkQ4P2.LinkClicked, linkQ4P3.LinkClicked, linkQ4P4.LinkClicked

        ' Both codes are stored before DialogResult is set, so they are in place when the caller
        ' reads them.
        m_selectedQueue = ComputeSelectedQueue(sender)
        m_selectedPart = ComputeSelectedPart(sender)

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub


#End Region

End Class
End Namespace
