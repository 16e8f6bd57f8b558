Namespace CreditorClaims
Partial Public Class SectionTaskPane
	Inherits Xceed.SmartUI.Controls.ExplorerTaskPane.SmartExplorerTaskPane

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.Name = "SectionPanel"
		Me.GroupSpacing = 10
		Me.MarginWidth = 10
	End Sub
End Class
End Namespace
