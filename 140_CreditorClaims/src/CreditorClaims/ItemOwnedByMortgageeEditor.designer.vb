Imports System.ComponentModel
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.ItemListDS

Namespace CreditorClaims
Partial Class ItemOwnedByMortgageeEditor
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtReasonOwned = New System.Windows.Forms.TextBox()
        Me.txtPriceOwned = New System.Windows.Forms.TextBox()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtReasonOwned
        '
        Me.tlpMain.SetColumnSpan(Me.txtReasonOwned, 2)
        Me.txtReasonOwned.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtReasonOwned.Enabled = False
        Me.txtReasonOwned.Location = New System.Drawing.Point(83, 29)
        Me.txtReasonOwned.MaxLength = 50
        Me.txtReasonOwned.Name = "txtReasonOwned"
        Me.txtReasonOwned.Size = New System.Drawing.Size(162, 20)
        Me.txtReasonOwned.TabIndex = 65
        '
        'txtPriceOwned
        '
        Me.txtPriceOwned.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPriceOwned.Enabled = False
        Me.txtPriceOwned.Location = New System.Drawing.Point(83, 3)
        Me.txtPriceOwned.Name = "txtPriceOwned"
        Me.txtPriceOwned.Size = New System.Drawing.Size(114, 20)
        Me.txtPriceOwned.TabIndex = 62
        Me.txtPriceOwned.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.ColumnCount = 3
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.Controls.Add(Me.txtPriceOwned, 1, 0)
        Me.tlpMain.Controls.Add(Me.txtReasonOwned, 1, 1)
        Me.tlpMain.Controls.Add(Me.Label2, 2, 0)
        Me.tlpMain.Controls.Add(Me.Label1, 0, 0)
        Me.tlpMain.Controls.Add(Me.Label3, 0, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.Size = New System.Drawing.Size(248, 52)
        Me.tlpMain.TabIndex = 70
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(203, 3)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 20)
        Me.Label2.TabIndex = 68
        Me.Label2.Text = "руб."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 20)
        Me.Label1.TabIndex = 67
        Me.Label1.Text = "По цене:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(3, 29)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 20)
        Me.Label3.TabIndex = 69
        Me.Label3.Text = "Основание:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ItemOwnedByMortgagee
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.Controls.Add(Me.tlpMain)
        Me.Name = "ItemOwnedByMortgagee"
        Me.Size = New System.Drawing.Size(248, 52)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

    Friend WithEvents txtReasonOwned As TextBox
    Friend WithEvents txtPriceOwned As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents tlpMain As TableLayoutPanel
End Class
End Namespace
