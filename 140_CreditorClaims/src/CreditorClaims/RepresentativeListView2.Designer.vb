Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RepresentativeListView2
    Inherits System.Windows.Forms.UserControl

    'Требуется для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer
    Public WithEvents grid As RepresentativeListView
    Friend WithEvents ColumnManagerRow1 As Xceed.Grid.ColumnManagerRow
    Friend WithEvents dataRowTemplate1 As Xceed.Grid.DataRow

    'Переопределение Dispose необходимо для очистки списка компонентов.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Windows Form Designer generated code"
    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.grid = New RepresentativeListView
        Me.dataRowTemplate1 = New Xceed.Grid.DataRow
        Me.ColumnManagerRow1 = New Xceed.Grid.ColumnManagerRow
        Me.SuspendLayout()
        '
        'grid
        '
        Me.grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grid.Location = New System.Drawing.Point(0, 0)
        Me.grid.Name = "ObjectListGrid"
        Me.grid.Size = New System.Drawing.Size(544, 276)
        Me.grid.TabIndex = 0
        '
        'ListRepresentatives
        '
        Me.Controls.Add(Me.grid)
        Me.Name = "ListRepresentatives"
        Me.Size = New System.Drawing.Size(456, 150)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
End Namespace
