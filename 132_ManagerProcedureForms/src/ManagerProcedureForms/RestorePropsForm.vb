' Modal dialog that edits an AccessRestorationProps through three check boxes. On load the
' object's flags fill the boxes. OK writes the boxes back into that same instance and returns
' DialogResult.OK, while Cancel leaves the object unchanged.
Imports OBVEVO.Common

Imports OBVEVO.Domain.Restore
Namespace ManagerProcedureForms
Public Class RestorePropsForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The parameterless constructor keeps this new default; the other constructor swaps in the
    ''' caller's instance, which OK then changes in place.
    ''' </summary>
    Private _restorationProps As AccessRestorationProps = New AccessRestorationProps
    Public Sub New(ByVal restorationProps As AccessRestorationProps)
        Me.New
        Me._restorationProps = restorationProps
    End Sub

    Public ReadOnly Property SelectedProps() As AccessRestorationProps
        Get
            Return _restorationProps
        End Get
    End Property

    Private Sub FormRestoreProps_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Handlers are attached before the boxes are filled, so setting Checked below can
        ' recompute the warning for the loaded values.
        AddHandler cbCreateBackup.CheckedChanged, AddressOf CheckBox_CheckedChanged
        AddHandler cbDeleteFiles.CheckedChanged, AddressOf CheckBox_CheckedChanged
        AddHandler cbSaveToFS.CheckedChanged, AddressOf CheckBox_CheckedChanged

        lblWarning.Visible = False

        cbCreateBackup.Checked = _restorationProps.IsCreateCurrentDataBackup
        cbDeleteFiles.Checked = _restorationProps.IsDeleteCurrentFilesInFS
        cbSaveToFS.Checked = _restorationProps.IsSaveToFSFromReserv

    End Sub

    Private Sub CheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

        UpdateWarningVisibility()

    End Sub

    Private Sub UpdateWarningVisibility()

        ' Both branches need backup off and delete on, differing only in cbSaveToFS, so deleting
        ' without a backup shows the warning. For example, backup off, delete on, save off shows
        ' it, while backup on hides it.
        If (cbCreateBackup.Checked = False AndAlso cbDeleteFiles.Checked AndAlso cbSaveToFS.Checked) OrElse (cbCreateBackup.Checked = False AndAlso cbSaveToFS.Checked = False AndAlso cbDeleteFiles.Checked) Then
            lblWarning.Visible = True
        Else
            lblWarning.Visible = False
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

        If lblWarning.Visible Then

            Dim message As String = "Выбранные настройки приведут к потере данных в файловом хранилище."
            ' Answering No returns without saving and leaves the dialog open.
            If Not Alert.YesNo(Owner, message) Then Return
        End If

        SaveSelection()

        DialogResult = DialogResult.OK
        Close()

    End Sub

    Private Sub SaveSelection()

        _restorationProps.IsCreateCurrentDataBackup = cbCreateBackup.Checked
        _restorationProps.IsDeleteCurrentFilesInFS = cbDeleteFiles.Checked
        _restorationProps.IsSaveToFSFromReserv = cbSaveToFS.Checked

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' SaveSelection is skipped, so the props keep their earlier values.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
End Namespace
