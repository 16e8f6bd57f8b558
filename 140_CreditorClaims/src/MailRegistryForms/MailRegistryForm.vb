' Declares the form's controls, the grid columns for mail items, and the private state it keeps:
' registry and mail-out datasets, shipping points, lookup dictionaries and the currently active
' grid cell editors. Dispose releases the autocomplete menu and the component container, then
' hands off to the base form.
Namespace MailRegistryForms
    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Public Class MailRegistryForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Component container, released in Dispose when disposing is True; no other shown code
        ''' reads it.
        ''' </summary>
        Private _components As System.ComponentModel.IContainer
        Friend WithEvents cmbTypeMail As System.Windows.Forms.ComboBox
        Friend WithEvents lblTypeMail As System.Windows.Forms.Label
        Friend WithEvents btnEditMailOut As System.Windows.Forms.ToolStripButton
        Friend WithEvents txtTypeMailReadonly As System.Windows.Forms.TextBox
        Friend WithEvents txtNoReturnReadonly As System.Windows.Forms.TextBox
        Friend WithEvents mail_number As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents sender As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents post_track_number As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents weight As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents declared_amount As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents type_envelope As System.Windows.Forms.DataGridViewComboBoxColumn

        ''' <summary>
        ''' Holds the same text as the name of the type_envelope column field, as the next constant
        ''' does for weight.
        ''' </summary>
        Private Const _typeEnvelopeColumnKey As String = "type_envelope"
        Private Const _weightColumnKey As String = "weight"
        Private _currentRegistryRow As OBVEVO.Data.MailRegistryDS.MailRegistryRow
        Private _registryDataSet As OBVEVO.Data.MailRegistryDS
        Private _mailOutDataSet As OBVEVO.Data.MailOutDS
        Private _shippingPoints As List(Of OBVEVO.Analytics.RussianPost.Models.UserShippingPoint)
        Private _isInitializing As Boolean
        ''' <summary>
        ''' Being ReadOnly, this can only be assigned in its declaration or a constructor, so it
        ''' stays fixed for the form's lifetime.
        ''' </summary>
        Public ReadOnly AllowEditing As Boolean
        Private _shippingNameText As String
        Private _shippingAmountText As String
        ''' <summary>
        ''' Like AllowEditing, fixed once construction ends.
        ''' </summary>
        Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
        Private Const _multipleValueMarker As String = "MULTIPLE"
        Private _valueLookup As Dictionary(Of String, String)
        Private _activeWeightEditor As DataGridViewTextBoxEditingControl
        Private _activeTypeEditor As DataGridViewComboBoxEditingControl
        Private _autocomplete As OBVEVO.Common.CS.UI.Controls.AutocompleteMenu
        Private _noReturnLabels As Dictionary(Of Global.Accounting.PostalMailHelper.ReturnOption, String)
        Private _columnCaptions As Dictionary(Of String, String)
        ''' <summary>
        ''' Shared, so one logger serves every instance of this form.
        ''' </summary>
        Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(MailRegistryForm))

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Try/Finally ensures the base form is disposed even if releasing either member
            ' throws.
            Try
                ' _autocomplete is released only when disposing is True, like _components
                ' below.
                If disposing AndAlso _autocomplete IsNot Nothing Then
                    _autocomplete.Dispose()
                End If
                If disposing AndAlso _components IsNot Nothing Then
                    _components.Dispose()
                End If
            Finally
                ' Runs on every call, whether disposing is True or False, with the same flag
                ' passed on.
                MyBase.Dispose(disposing)
            End Try
        End Sub
    End Class
End Namespace
