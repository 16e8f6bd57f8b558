' Edits the price and reason for an item owned by the mortgagee, loading both from an item row and
' re-raising field, visibility and enablement changes as ContentChanged. Enabling the price box
' also enables the reason box through the shared change handler. ValidatePrice checks the price
' against the caller's validation context.
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.Util
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data.ItemListDS
Imports OBVEVO.Data.DBCommon


Namespace CreditorClaims
Public Class ItemOwnedByMortgageeEditor

    Public Sub New()
        InitializeComponent()
        'Форма Залогодержателя
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

#Region "Form field events handling"

    Public Event ContentChanged As EventHandler

#End Region

#Region "Form properties"

    Public Property PriceOwned() As String
        Get
            Return txtPriceOwned.Text
        End Get
        Set(ByVal value As String)
            txtPriceOwned.Text = value
        End Set
    End Property

    Public Property ReasonOwned() As String
        Get
            Return txtReasonOwned.Text
        End Get
        Set(ByVal value As String)
            txtReasonOwned.Text = value
        End Set
    End Property

    Public Property OwnedByMortgagee() As Boolean
        Get
            ' A hidden editor reports false even when the price box is enabled.
            Return txtPriceOwned.Enabled AndAlso Me.Visible
        End Get
        Set(ByVal value As Boolean)
            txtPriceOwned.Enabled = value
        End Set
    End Property

#End Region

#Region "Form data load/save"

    Public Sub LoadFromRow(ByVal itemRow As ItemListRow)
        ' Setting these boxes fires Content_Changed, so loading a row also raises ContentChanged.
        txtPriceOwned.Text = StringDBValue(itemRow, "owned_by_price", DBTypeEnum.Currency)
        txtReasonOwned.Text = StringDBValue(itemRow, "owned_by_reason", DBTypeEnum.String)
    End Sub

#End Region

#Region "Form validation"

    Private Sub Content_Changed(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.VisibleChanged, _
            txtPriceOwned.TextChanged, _
            txtPriceOwned.EnabledChanged, _
            txtReasonOwned.TextChanged

        txtReasonOwned.Enabled = txtPriceOwned.Enabled

        ' This assignment raises TextChanged again, which re-enters this handler before the outer
        ' call raises ContentChanged.
        If txtPriceOwned.Text.Trim() = "" Then txtPriceOwned.Text = Util.FormatCurrency(0)

        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    Public Sub ValidatePrice(ByVal context As ValidationContext)
        ' Text that is exactly "0,00" skips the check, so the 0.01 minimum applies only to other
        ' entries while the price box is enabled.
        If (txtPriceOwned.Enabled AndAlso txtPriceOwned.Text <> "0,00") Then
            context.ValidateCurrency(txtPriceOwned, 0.01, Double.MaxValue)
        End If
    End Sub

    Private Sub txtPriceOwned_Click(sender As Object, e As EventArgs) Handles txtPriceOwned.Click
        txtPriceOwned.SelectAll()
    End Sub

#End Region
End Class
End Namespace
