' Holds the filter type string and filter item specifications given to the constructor and exposes
' them through IUserFilterState, together with the shared UserFilter instance.
Imports GARTARO.Filters.Core

#Region "===Фильтры в текущем бюро==="

Namespace ManagerProcedureForms
Public Class UserFilterState
   Implements IUserFilterState

   Private _filterSpecifications As GARTARO.Filters.Core.FilterItemsSpecs
   Public ReadOnly Property FilterSpecifications As FilterItemsSpecs Implements IUserFilterState.FilterSpecifications
      Get
         Return _filterSpecifications
      End Get
   End Property


   ''' <summary>
   ''' Returns the shared UserFilter.Instance, so every UserFilterState sees the same object.
   ''' </summary>
   Public ReadOnly Property UserFilterInstance As UserFilter Implements IUserFilterState.UserFilterInstance
      Get
         Return UserFilter.Instance
      End Get

   End Property

   Private _userFilterType As String
   Public ReadOnly Property UserFilterType As String Implements IUserFilterState.UserFilterType
      Get
         Return _userFilterType
      End Get
   End Property


   ''' <summary>
   ''' Both values are set only here, since the properties have no setters.
   ''' </summary>
   Sub New(ByVal UserFilterType As String, ByVal FS As FilterItemsSpecs)
      _userFilterType = UserFilterType
      _filterSpecifications = FS
   End Sub
End Class
End Namespace

#End Region
