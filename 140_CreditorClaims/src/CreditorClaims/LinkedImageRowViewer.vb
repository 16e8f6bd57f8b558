' Grid cell viewer that draws a link icon beside claims marked as joint through _have_group_id and
' leaves other cells without an image.
Imports Xceed.Grid.Collections
Imports Xceed.Grid
Imports OBVEVO.UI
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Namespace CreditorClaims

Public Class LinkedImageRowViewer
    Inherits ViewRowImageBaseRight


#Region "Свойства"

    Private ImageLinked As Image

#End Region

#Region "Свойства"

    Public ReadOnly Property ImgLinked() As Image
        Get
            ' The icon is loaded on first use and reused for every later cell.
            If ImageLinked Is Nothing Then ImageLinked = IconList.GetImage("linked.png")

            Return ImageLinked
        End Get
    End Property
#End Region

#Region "Методы"

    Protected Overrides Function LoadImage(ByVal cell As Xceed.Grid.Cell) As Image
        ' DirectCast assumes the cell sits in a data row, and the next cast assumes the grid is
        ' bound to a claim table view.
        Dim r As Xceed.Grid.DataRow = DirectCast(cell.ParentRow, Xceed.Grid.DataRow)
        ' The claim row is taken from the grid row's source object. The icon is shown only for joint claims.
        Dim mrc As CreditorRegistryDS.CreditorClaimRow = CType(CType(r.SourceObject, System.Data.DataRowView).Row, CreditorRegistryDS.CreditorClaimRow)

        If mrc._have_group_id Then
            Return ImgLinked
        End If
        Return Nothing
    End Function

#End Region

End Class
End Namespace
