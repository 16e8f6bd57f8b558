' Grid state whose data table gains an image_status column copied from each row's status. Rows are
' keyed by analytics_query_id, and ClearDataSource does nothing.
Namespace CreditorClaims
Public Class ImageStatusGrid
    Inherits GridViewState

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
        Get
            Dim dt As DataTable

            dt.Columns.Add("image_status")
            For Each dr As DataRow In dt.Rows
                dr("image_status") = dr("status")
            Next
            Return dt
        End Get
    End Property

    Public Overrides Sub ClearDataSource()
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "analytics_query_id"
        End Get
    End Property


End Class
End Namespace
