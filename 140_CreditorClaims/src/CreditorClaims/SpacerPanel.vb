' Status-bar spring panel that takes up spare space but paints no foreground.
Option Strict On
Imports Xceed.SmartUI

Namespace CreditorClaims
Public Class SpacerPanel
	Inherits Xceed.SmartUI.Controls.StatusBar.SpringPanel
	Public Sub New()

	End Sub
	Protected Overrides Sub PaintForeground(ByVal e As SmartItemPaintEventArgs)
	End Sub
End Class
End Namespace
