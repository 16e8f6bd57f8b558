' Grid row types for the creditor claims view: one picks a status icon for each claim, and the
' others control how cell text is painted. ClaimStatusRow fetches each icon from IconList on first
' use and keeps it in a field. Its LoadImage maps a claim's fields to one of those icons.
' CenteredTextRow paints text with a settable horizontal alignment, and SingleLineTextRow turns
' line breaks into spaces before painting.
Imports OBVEVO.Data
Imports Xceed.Grid

Namespace CreditorClaims
Public Class ClaimStatusRow
    Inherits OBVEVO.UIBase.ViewRowImageBase




    ''' <summary>
    ''' Each image is fetched from IconList the first time its property is read and then reused by
    ''' this row instance. All five image properties follow this pattern.
    ''' </summary>
    Private _archiveImage As Image
    Public ReadOnly Property ImgArchive() As Image
        Get
            If _archiveImage Is Nothing Then
                _archiveImage = OBVEVO.UIBase.IconList.GetImage("archive.png")
            End If
            Return _archiveImage
        End Get
    End Property

    Private _deletedImage As Image
    Public ReadOnly Property ImgDeleted() As Image
        Get
            If _deletedImage Is Nothing Then
                _deletedImage = OBVEVO.UIBase.IconList.GetImage("deleted.png")
            End If
            Return _deletedImage
        End Get
    End Property
    Private _stoppedImage As Image
    Public ReadOnly Property ImgStoped() As Image
        Get
            If _stoppedImage Is Nothing Then
                _stoppedImage = OBVEVO.UIBase.IconList.GetImage("stoped.png")
            End If
            Return _stoppedImage
        End Get
    End Property

    Private _movedImage As Image
    Public ReadOnly Property ImgMoved() As Image
        Get
            If _movedImage Is Nothing Then
                _movedImage = OBVEVO.UIBase.IconList.GetImage("moved.png")
            End If
            Return _movedImage
        End Get
    End Property

    Private _deniedImage As Image
    Public ReadOnly Property DeniedImage() As Image
        Get
            If _deniedImage Is Nothing Then
                _deniedImage = OBVEVO.UIBase.IconList.GetImage("otkaz.png")
            End If
            Return _deniedImage
        End Get
    End Property

    Protected Overrides Function LoadImage(ByVal cell As Xceed.Grid.Cell) As Image
        ' The claim is taken from the grid row's own source object, so sorting or grouping does
        ' not matter. The data source must be a DataTable of CreditorClaimRow, or the casts throw.
        Dim row As Xceed.Grid.DataRow = CType(cell.ParentRow, Xceed.Grid.DataRow)
        Dim claim As CreditorRegistryDS.CreditorClaimRow = _
            CType(CType(row.SourceObject, System.Data.DataRowView).Row, CreditorRegistryDS.CreditorClaimRow)
        ' The tests run in this order and the first match wins. A claim whose root_id differs from
        ' claim_id, or that is archived, always gets the archive icon. A claim with include false,
        ' is_denied true and an exclude_date set matches the deleted branch first. So the denied
        ' icon appears only when exclude_date is null and status is not 1.
        If Not claim.root_id = claim.claim_id OrElse claim.is_archive Then
            Return ImgArchive
        ElseIf Not claim.include AndAlso Not claim.is_denied Then
            Return ImgStoped
        ElseIf Not claim.Isexclude_dateNull Then
            Return ImgDeleted
        ElseIf Not claim.IsstatusNull AndAlso claim.status = 1 Then
            Return ImgMoved
        ElseIf Not claim.include AndAlso claim.is_denied Then
            Return DeniedImage
        Else
            Return Nothing
        End If

    End Function
End Class

Public Class CenteredTextRow
    Inherits OBVEVO.UIBase.ViewRowBase
    ''' <summary>
    ''' This is a public field, so callers can change the alignment on each row instance before
    ''' painting. Center is the default.
    ''' </summary>
    Public Alignment As Xceed.Grid.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center

    Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
        PaintString(e, cell, 0, Alignment, 10, False, "")
    End Sub

End Class

Public Class SingleLineTextRow
    Inherits OBVEVO.UIBase.ViewRowBase

    Public Overrides Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean
        ' Each CRLF pair becomes one space, so a value "a" + CRLF + "b" paints as "a b".
        Dim text As String = cell.Value.ToString().Replace(vbCrLf, " ")
        Paint(e, cell, text)
        Return True
    End Function

End Class

End Namespace
