' Finds by exact name the first NamedCustomDBFilter in a list, or returns Nothing when none
' matches.
Imports GARTARO.Filters.Core

Namespace ManagerProcedureForms
Public Class NamedFilterFinder

#Region "Формирование sql запросов"

   ''' <summary> Ищет фильтр с заданным именем в коллекции </summary>
   Public Shared Function FindFilterByName(ByVal name As String, ByVal collectionFilter As System.Collections.IList) As NamedCustomDBFilter
      ' Every item is cast to NamedCustomDBFilter, so a list holding other types throws.
      For Each Filter As NamedCustomDBFilter In collectionFilter
         If Filter.Name = name Then Return Filter
      Next
      Return Nothing
   End Function

#End Region

End Class
End Namespace
