Imports Xceed.SmartUI.Controls.ExplorerTaskPane

Namespace ManagerProcedureForms
    Partial Class SectionPanel
        Inherits SmartExplorerTaskPane

        Private Components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Освобождает ресурсы.
        ''' </summary>
        ''' <param name="disposing">True - уничтожить управляемые ресурсы, False иначе.</param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If (disposing) AndAlso Not Components Is Nothing Then
                Components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

#Region " Windows Form Designer generated code "
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Name = "SectionPanel"
            GroupSpacing = 10
            MarginWidth = 10
        End Sub

#End Region
    End Class
End Namespace
