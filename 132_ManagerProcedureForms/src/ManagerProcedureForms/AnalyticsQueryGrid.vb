' Grid view state whose data source adds an image_status column that copies each row's status
' value, so the image cell viewer can draw an icon for it; rows are keyed by analytics_query_id.
Imports OBVEVO
Imports OBVEVO.Common
Imports OBVEVO.Common.Cs.DataMap
Imports OBVEVO.UIBase
Imports Xceed.Grid
Namespace ManagerProcedureForms
Public Class AnalyticsQueryGrid
        Inherits GridViewState

        Public Sub New(ByVal view As UIBase.IView)
            MyBase.New(view)
        End Sub

        Public Overrides ReadOnly Property DataSource() As DataTable
            Get
                Dim dt As DataTable
                dt = Nothing
                dt.Columns.Add("image_status")

                For Each r As System.Data.DataRow In dt.Rows
                    r("image_status") = r("status")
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
