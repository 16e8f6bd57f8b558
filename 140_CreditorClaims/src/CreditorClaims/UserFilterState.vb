' Implements the filter library's IUserFilterState contract by storing a filter type string and a
' FilterItemsSpecs passed to the constructor, returning both unchanged through read-only
' properties, and reading the user filter from the library's shared instance on each access.
Namespace CreditorClaims
''' <summary>
''' Holds a filter type and its specifications, fixed at construction. UserFilterInstance is always
''' the shared UserFilter.Instance, never per object.
''' </summary>
Public Class UserFilterState
    Implements GARTARO.Filters.Core.IUserFilterState

#Region "Implementation of IUserFilterState"
    ''' <summary>
    ''' Backing field assigned only in the constructor; no other member of the class writes it.
    ''' </summary>
    Private _FilterSpecifications As GARTARO.Filters.Core.FilterItemsSpecs
    Public ReadOnly Property FilterSpecifications() As GARTARO.Filters.Core.FilterItemsSpecs Implements GARTARO.Filters.Core.IUserFilterState.FilterSpecifications
        Get
            Return _FilterSpecifications
        End Get
    End Property


    Public ReadOnly Property UserFilterInstance() As GARTARO.Filters.Core.UserFilter Implements GARTARO.Filters.Core.IUserFilterState.UserFilterInstance
        Get
            Return GARTARO.Filters.Core.UserFilter.Instance
        End Get
    End Property

    Private _UserFilterType As String
    Public ReadOnly Property UserFilterType() As String Implements GARTARO.Filters.Core.IUserFilterState.UserFilterType
        Get
            Return _UserFilterType
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Neither argument is checked, so a Nothing or empty value is stored and later returned by the
    ''' properties as is.
    ''' </summary>
    Public Sub New(ByVal UserFilterType As String, ByVal FilterSpecifications As GARTARO.Filters.Core.FilterItemsSpecs)
        Me._UserFilterType = UserFilterType
        Me._FilterSpecifications = FilterSpecifications
    End Sub
End Class
End Namespace
