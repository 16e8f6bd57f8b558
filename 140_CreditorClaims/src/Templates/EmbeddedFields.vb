Namespace Templates

    ''' <summary>
    ''' Names of the parameters the program fills into a document template itself (the template's
    ''' Props rows carry them as dataname).
    ''' </summary>
    Public NotInheritable Class EmbeddedFields

        ''' <summary>The outgoing (registry) number of the letter the document is sent with.</summary>
        Public Const ОАУ_НомерИсходящего As String = "ОАУ_НомерИсходящего"

        Private Sub New()
        End Sub
    End Class

End Namespace
