' Customizes how Xceed grid rows are painted in the curator collection view. ClaimImageRow chooses
' a status icon for each creditor claim from that claim's flags. AlignedTextRow paints text with
' an adjustable horizontal alignment. SingleLineTextRow flattens multi-line cell text onto one
' line.
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports Xceed.Grid

Namespace ManagerProcedureForms

Public Class ClaimImageRow
    Inherits ViewRowImageBase

    ''' <summary>
    ''' Each icon is loaded from IconList the first time its property is read, then cached on this
    ''' row instance.
    ''' </summary>
    Private _imgArchive As Image
    Private _imgDeleted As Image
    Private _imgStoped As Image
    Private _imgMoved As Image
    Private _imgOtkaz As Image

    Public ReadOnly Property ImgArchive() As Image
        Get
            If (Me._imgArchive Is Nothing) Then
                Me._imgArchive = IconList.GetImage("archive.png")
            End If
            Return Me._imgArchive
        End Get
    End Property

    Public ReadOnly Property ImgDeleted() As Image
        Get
            If (Me._imgDeleted Is Nothing) Then
                Me._imgDeleted = IconList.GetImage("deleted.png")
            End If
            Return Me._imgDeleted
        End Get
    End Property

    Public ReadOnly Property ImgStoped() As Image
        Get
            If (Me._imgStoped Is Nothing) Then
                Me._imgStoped = IconList.GetImage("stoped.png")
            End If
            Return Me._imgStoped
        End Get
    End Property

    Public ReadOnly Property ImgMoved() As Image
        Get
            If (Me._imgMoved Is Nothing) Then
                Me._imgMoved = IconList.GetImage("moved.png")
            End If
            Return Me._imgMoved
        End Get
    End Property

    Public ReadOnly Property ImgOtkaz() As Image
        Get
            If (Me._imgOtkaz Is Nothing) Then
                Me._imgOtkaz = IconList.GetImage("otkaz.png")
            End If
            Return Me._imgOtkaz
        End Get
    End Property

    ''' <summary>
    ''' The checks are first-match, so their order decides the icon. For example, a claim with
    ''' include False, is_denied False and a set exclude_date shows the stopped icon, not the
    ''' deleted one.
    ''' </summary>
    Protected Overrides Function LoadImage(ByVal cell As Xceed.Grid.Cell) As System.Drawing.Image
        Dim row As Xceed.Grid.DataRow = CType(cell.ParentRow, Xceed.Grid.DataRow)
        Dim drv As CreditorRegistryDS.CreditorClaimRow = CType(CType(row.SourceObject, DataRowView).Row, CreditorRegistryDS.CreditorClaimRow)
        ' A claim whose root_id differs from its claim_id shows the archive icon whatever its
        ' other flags are.
        If drv.root_id <> drv.claim_id OrElse drv.is_archive Then Return Me.ImgArchive
        If drv.include = False AndAlso drv.is_denied = False Then Return Me.ImgStoped
        If Not drv.Isexclude_dateNull Then Return Me.ImgDeleted
        If Not drv.IsstatusNull() AndAlso drv.status = 1 Then Return Me.ImgMoved
        If drv.include = False AndAlso drv.is_denied = True Then Return Me.ImgOtkaz
        ' No earlier case matched, so the cell gets no icon.
        Return Nothing
    End Function

End Class

Public Class AlignedTextRow
    Inherits OBVEVO.UIBase.ViewRowBase

    ''' <summary>
    ''' A public field that defaults to Center; a new value takes effect on the next Paint.
    ''' </summary>
    Public Alignment As Xceed.Grid.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center
    Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
        Me.PaintString(e, cell, 0, Me.Alignment, 10, False, "")
    End Sub

End Class

Public Class SingleLineTextRow
    Inherits OBVEVO.UIBase.ViewRowBase

    Public Overrides Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean
        ' Only CR+LF pairs become spaces, so a lone CR or LF stays in the string.
        Dim s As String = cell.Value.ToString.Replace(vbCrLf, " ")
        Me.Paint(e, cell, s)
        Return True
    End Function

End Class


End Namespace
