Namespace CreditorClaims
Partial Class RegistryCreditorContentView

    ''' <summary> 
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.Name = "RegistryCreditorContentView"
    End Sub

End Class
End Namespace
