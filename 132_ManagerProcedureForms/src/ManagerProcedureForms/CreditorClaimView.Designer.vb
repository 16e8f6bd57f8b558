Namespace ManagerProcedureForms
Partial Class CreditorClaimView
	Inherits CreditorClaims.RegistryGridView

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		'
		'RegistryClaimCurContentView
		'
		Me.Name = "RegistryClaimCurContentView"

	End Sub

End Class
End Namespace
