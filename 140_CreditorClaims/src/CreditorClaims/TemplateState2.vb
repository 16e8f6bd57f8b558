' FormActionTemplate casts the view to ActionTemplateForm. CurrentActivityItem returns the first
' ActivityItems entry whose id equals ProcedureID, or Nothing, and FillProcedureList uses that to
' reset a selection that is no longer listed.
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class TemplateState2
    Inherits WorkspaceState

    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub

    Public ReadOnly Property FormActionTemplate() As ActionTemplateForm
        Get
            Return CType(View, ActionTemplateForm)
        End Get
    End Property

    Public ReadOnly Property CurrentActivityItem() As ProcedureItem2
        Get
            For Each item As ProcedureItem2 In ActivityItems
                If item.ProcedureId = ProcedureID Then
                    Return item
                End If
            Next
            Return Nothing
        End Get
    End Property

End Class
End Namespace
