' Builds SQL filter parameters and a WHERE clause from a named filter, optionally merging a user
' filter, and asks the user to confirm a filter template in a dialog.
Imports GARTARO.Filters.Core
Imports GARTARO.Filters.GUI
Imports OBVEVO.Data
Imports OBVEVO.Data.FO

Namespace ManagerProcedureForms
Public Class NamedFilterParams
   Inherits BaseFilterParams

   Public Sub New(tmpFilter As NamedCustomDBFilter, Optional ByVal WhereString As String = " WHERE ")
      MyBase.New(tmpFilter, WhereString)
   End Sub

   Public Sub New(tmpFilter As NamedCustomDBFilter, UserFilter As NamedCustomDBFilter, Optional ByVal WhereString As String = " WHERE ")
      MyBase.New(tmpFilter, WhereString)
      If UserFilter IsNot Nothing Then
         Dim userFilterParam = New BaseFilterParams(UserFilter, String.Empty)
         FilterParams.AddRange(userFilterParam.FilterParams)
         If Not String.IsNullOrEmpty(userFilterParam.FilterWhere) Then
            If String.IsNullOrEmpty(FilterWhere) Then
               FilterWhere = String.Format(" WHERE {0}", userFilterParam.FilterWhere)
            Else
               FilterWhere = String.Format("{0} AND {1}", FilterWhere, userFilterParam.FilterWhere)
            End If
         End If
      End If
   End Sub
   Public Shared Function ConfirmFilterTemplate(tmpFilter As NamedCustomDBFilter, tmpParams As WorkspaceState) As Boolean
      ' A filter with no field filters skips the dialog and counts as confirmed; only Cancel
      ' returns False.
      If tmpFilter.FieldFilters.Count > 0 Then
         Dim nFilterDialogArg As New FilterTemplateDialogArguments(tmpFilter, New AMADataMap)
         Using FilterDialog As Form = New FilterTemplateDialog(nFilterDialogArg)
         FilterDialog.Icon = tmpParams.MainForm.Icon
         If FilterDialog.ShowDialog(tmpParams.MainForm) = DialogResult.Cancel Then Return False
         End Using
      End If

      Return True
   End Function
End Class
End Namespace
