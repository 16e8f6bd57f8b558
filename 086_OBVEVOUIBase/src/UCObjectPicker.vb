' Shows a text box beside a link label. Clicking the link opens a lookup dialog, chosen by the
' settings given to Init, and records the row the user picks. A pick sets SelectItem and raises
' Selected. Edits to the text, including those made through SetValue, raise ContentChanged. Init
' must run first, since before that the link, SetCurrentFilter and SetBtnDelVisible do nothing.
' The displayed text and Tag are set separately from the selection, so SetValue and SetEmpty leave
' SelectItem as it is.
Imports OBVEVO.UIBase.Lookup

Partial Public Class UCObjectPicker
    Public Event ContentChanged As EventHandler

    Private m_lookupSettings As LookupSettings

    ''' <summary>
    ''' This is a public field, so outside code can change the selection without raising Selected.
    ''' </summary>
    Public _select_item As DataRow
    Public ReadOnly Property SelectItem() As DataRow
        Get
            Return _select_item
        End Get
    End Property
    Public ReadOnly Property IsSelected() As Boolean
        Get
            Return _select_item IsNot Nothing
        End Get
    End Property

    Public Delegate Sub DelegateSelection(ByVal sender As UCObjectPicker, ByVal row As DataRow)
    Public Event Selected As DelegateSelection

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub OnSelected(ByVal row As DataRow)
        _select_item = row
        RaiseEvent Selected(Me, row)
    End Sub

    Public Sub SetCurrentFilter(ByVal filter As LookupFilter)
        If Me.m_lookupSettings IsNot Nothing Then
            m_lookupSettings.FilterDefault = filter
        End If
    End Sub

    Public Sub SetBtnDelVisible(ByVal isVisible As Boolean)
        If Me.m_lookupSettings IsNot Nothing Then
            m_lookupSettings.IsBtnDelVisible = isVisible
        End If
    End Sub

    Public Sub Init(ByVal settings As LookupSettings, ByVal read_only As Boolean)
        m_lookupSettings = settings
        txtText.ReadOnly = read_only
    End Sub

    Private Sub OnOpenLookupForm()
        If m_lookupSettings IsNot Nothing Then
            ' The previous selection is cleared before the dialog opens. A cancelled dialog, or an
            ' OK with nothing selected, therefore leaves IsSelected False.
            Me._select_item = Nothing

            Select Case m_lookupSettings.TypeOfLookup
                Case TypeLookup.Lookup, TypeLookup.NewCounterparty
                    Dim frm As New StandartLookup.FormLookup(m_lookupSettings)
                    If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso frm.MyState.IsSelected Then
                        ' When the dialog's state holds an analytics row, that row is reported in
                        ' place of the plain SelectItem.
                        If IsNothing(frm.MyState.SelectItemAnalytics) Then
                            Me.OnSelected(frm.MyState.SelectItem)
                        Else
                            Me.OnSelected(frm.MyState.SelectItemAnalytics)
                        End If
                    End If
                ' Any other TypeOfLookup value falls through the Select Case with no dialog, but
                ' the selection has already been cleared.
                Case TypeLookup.LightLookup
                    Dim frm As New LightLookup.FormLightLookup(m_lookupSettings)
                    If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso frm.MyState.IsSelected Then
                        Me.OnSelected(frm.MyState.SelectItem)
                    End If
            End Select
        End If
    End Sub

    Private Sub lnkOpen_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkOpen.LinkClicked
        OnOpenLookupForm()
    End Sub

    ''' <summary>
    ''' Setting txtText.Text programmatically, as SetValue does, also lands here. This forwards both
    ''' the control's own TextChanged and ContentChanged.
    ''' </summary>
    Private Sub txtText_TextChanged(sender As Object, e As EventArgs) Handles txtText.TextChanged
        OnTextChanged(e)
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub SetEmpty()
        SetValue(String.Empty, Nothing)
    End Sub

    Public Sub SetValue(ByVal text As String)
        SetValue(text, Nothing)
    End Sub

    Public Sub SetValue(ByVal text As String, ByVal tag As Object)
        txtText.Text = text
        Me.Tag = tag
    End Sub

    ''' <summary>
    ''' The argument is the width wanted for the text part, and the link width is added to it. For
    ''' example, with lnkOpen 20 wide and width 200, the control becomes 220 wide.
    ''' </summary>
    Public Sub SetWidthText(ByVal width As Integer)
        Me.Width = lnkOpen.Width + width
    End Sub

    Private Sub lnkOpen_Paint(sender As Object, e As PaintEventArgs) Handles lnkOpen.Paint
        If (lnkOpen.Focused) Then
            ' The focus frame is inset from the link's client area. For a 60 by 20 client area,
            ' the rectangle is at (5, 3) and measures 53 by 13.
            ControlPaint.DrawFocusRectangle(e.Graphics, New Rectangle(5, 3, lnkOpen.ClientRectangle.Width - 7, lnkOpen.ClientRectangle.Height - 7))
        End If
    End Sub
End Class
