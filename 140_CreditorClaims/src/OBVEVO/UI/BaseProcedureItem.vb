' Base type for entries in the procedure picker. A derived class supplies Title, and an entry
' whose Title equals TitleCreateProc counts as the create-procedure entry rather than an existing
' procedure.
Namespace OBVEVO.UI
''' <summary>
''' Элемент для выбора ПУ
''' </summary>
Public Class BaseProcedureItem

    Public Const TitleCreateProc As String = "+ Зарегистрировать процедуру"

    Public Id As Guid = Guid.Empty

    Public ReadOnly Property IsCreateProcedure As Boolean
        Get
            Return Me.Title = TitleCreateProc
        End Get
    End Property

    Public Overridable ReadOnly Property Title As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Sub New()
        'do nothing
    End Sub

    Public Sub New(ByVal _id As Guid)
        Id = _id
    End Sub

End Class
End Namespace
