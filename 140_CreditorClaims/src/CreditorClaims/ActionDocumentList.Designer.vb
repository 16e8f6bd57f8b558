Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActionDocumentList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents gbDocumets As System.Windows.Forms.GroupBox
    Friend WithEvents lblNoDocuments As System.Windows.Forms.Label
    Friend WithEvents pnlItems As System.Windows.Forms.Panel
    Friend WithEvents linkNewDocument As System.Windows.Forms.LinkLabel
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbDocumets = New System.Windows.Forms.GroupBox()
        Me.pnlItems = New System.Windows.Forms.Panel()
        Me.lblNoDocuments = New System.Windows.Forms.Label()
        Me.linkNewDocument = New System.Windows.Forms.LinkLabel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.gbDocumets.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbDocumets
        '
        Me.gbDocumets.Controls.Add(Me.lblNoDocuments)
        Me.gbDocumets.Controls.Add(Me.pnlItems)
        Me.gbDocumets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbDocumets.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbDocumets.Location = New System.Drawing.Point(3, 3)
        Me.gbDocumets.Name = "gbDocumets"
        Me.gbDocumets.Size = New System.Drawing.Size(587, 143)
        Me.gbDocumets.TabIndex = 1
        Me.gbDocumets.TabStop = False
        Me.gbDocumets.Text = "Сопроводительные документы"
        '
        'pnlItems
        '
        Me.pnlItems.AutoScroll = True
        Me.pnlItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlItems.Location = New System.Drawing.Point(3, 16)
        Me.pnlItems.Name = "pnlItems"
        Me.pnlItems.Size = New System.Drawing.Size(581, 124)
        Me.pnlItems.TabIndex = 2
        Me.pnlItems.TabStop = True
        '
        'lblNoDocuments
        '
        Me.lblNoDocuments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNoDocuments.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNoDocuments.Location = New System.Drawing.Point(10, 18)
        Me.lblNoDocuments.Name = "lblNoDocuments"
        Me.lblNoDocuments.Size = New System.Drawing.Size(557, 16)
        Me.lblNoDocuments.TabIndex = 1
        Me.lblNoDocuments.Text = "С мероприятием не связано ни одного документа"
        Me.lblNoDocuments.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'linkNewDocument
        '
        Me.linkNewDocument.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkNewDocument.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.linkNewDocument.Location = New System.Drawing.Point(3, 149)
        Me.linkNewDocument.Name = "linkNewDocument"
        Me.linkNewDocument.Size = New System.Drawing.Size(587, 20)
        Me.linkNewDocument.TabIndex = 2
        Me.linkNewDocument.TabStop = True
        Me.linkNewDocument.Text = "Добавить документ к мероприятию ..."
        Me.linkNewDocument.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.linkNewDocument, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.gbDocumets, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(593, 169)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'ActionDocumentList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ActionDocumentList"
        Me.Size = New System.Drawing.Size(662, 128)
        Me.gbDocumets.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel

End Class
End Namespace
