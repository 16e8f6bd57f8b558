' Window state for the template form, exposing the view as its form and finding the procedure item
' for the stored ID.
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms

    Public Class TemplateFormState
        Inherits WorkspaceState

        Public Sub New(view As IView)
            MyBase.New(view)
        End Sub

        Public ReadOnly Property FormActionTemplate As ActionTemplateForm
            Get
                Return DirectCast(Me.View, ActionTemplateForm)
            End Get
        End Property

        ''' <summary>
        ''' Linear search where the first match wins; Nothing means no item has the ID.
        ''' </summary>
        Public ReadOnly Property CurrentActivityItem As ProcedureItem2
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
