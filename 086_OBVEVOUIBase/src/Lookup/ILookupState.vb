Imports System.Data
Namespace Lookup
Public Interface ILookupState

    Property Source() As DataTable

    ''' <summary>
    ''' Read-only here, so callers can replace Source but cannot set the selection.
    ''' </summary>
    ReadOnly Property SelectItem() As DataRow

    ''' <summary>The selected rows; with getIncludingAnalytics the package rows when there are any.</summary>
    ReadOnly Property SelectRows(ByVal getIncludingAnalytics As Boolean) As System.Collections.ArrayList
End Interface
End Namespace
