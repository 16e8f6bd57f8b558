Namespace BO

    ''' <summary>A choice a list offers: the text it shows and the id it stands for.</summary>
    Public Class ItemList

        Public Sub New(ByVal description As String, ByVal value As Guid)
            Me.Description = description
            Me.Value = value
        End Sub

        Public Property Description As String
        Public Property Value As Guid

    End Class

End Namespace
