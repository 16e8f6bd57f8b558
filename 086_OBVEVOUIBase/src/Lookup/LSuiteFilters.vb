' Shared filter arrays and a single filter, all Nothing until assigned.
Imports OBVEVO.Domain.DB

Namespace Lookup
Public Class LSuiteFilters
    Public Shared ContactTypes() As LookupFilter
    Public Shared ContactsAndChildren As LookupFilter
    Public Shared CC() As LookupFilter
    Public Shared CCD() As LookupFilter
End Class
End Namespace
