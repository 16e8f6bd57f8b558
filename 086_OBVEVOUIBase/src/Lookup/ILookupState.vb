Imports System.Data
Namespace Lookup
Public Interface ILookupState

    Property Source() As DataTable

    ''' <summary>
    ''' Read-only here, so callers can replace Source but cannot set the selection.
    ''' </summary>
    ReadOnly Property SelectItem() As DataRow
End Interface
End Namespace
