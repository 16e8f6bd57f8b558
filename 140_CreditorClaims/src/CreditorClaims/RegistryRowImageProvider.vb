' Picks a status icon for each row of a creditor registry grid. LoadImage, overriding the base
' class hook, goes from the cell's parent grid row to its bound typed data row and maps the
' registry state number to one of four icons. Each icon is fetched from IconList by file name
' through its read-only property, which caches it in the matching private field.
Imports OBVEVO.UIBase
Imports Xceed.Grid
Imports OBVEVO.Data


Namespace CreditorClaims
''' <summary>
''' RegistryCreditorRowInfo
''' </summary>
''' <remarks></remarks>
Public Class RegistryRowImageProvider

    Inherits ViewRowImageBase

    Private _imgArchive As Drawing.Image

    Private _imgDeleted As Drawing.Image

    Private _imgStoped As Drawing.Image

    Private _imgMoved As Drawing.Image

    Public ReadOnly Property ImgArchive() As Drawing.Image
        Get
            ' Each icon is loaded on first use and then kept for the life of this provider
            ' instance.
            If _imgArchive Is Nothing Then
                _imgArchive = IconList.GetImage("archive.png")
            End If
            Return _imgArchive
        End Get
    End Property

    Public ReadOnly Property ImgDeleted() As Drawing.Image
        Get
            If _imgDeleted Is Nothing Then
                _imgDeleted = IconList.GetImage("deleted.png")
            End If
            Return _imgDeleted
        End Get
    End Property

    Public ReadOnly Property ImgStoped() As Drawing.Image
        Get
            If _imgStoped Is Nothing Then
                _imgStoped = IconList.GetImage("stoped.png")
            End If
            Return _imgStoped
        End Get
    End Property

    Public ReadOnly Property ImgMoved() As Drawing.Image
        Get
            If _imgMoved Is Nothing Then
                _imgMoved = IconList.GetImage("moved.png")
            End If
            Return _imgMoved
        End Get
    End Property

    Protected Overrides Function LoadImage(ByVal cell As Xceed.Grid.Cell) As Drawing.Image

        ' Both casts assume the cell sits in a data row bound through a DataRowView to a
        ' CreditorRegistryRow; any other row or source object makes CType throw
        ' InvalidCastException.
        Dim row As Xceed.Grid.DataRow = CType(cell.ParentRow, Xceed.Grid.DataRow)
        Dim dataRow As CreditorRegistryDS.CreditorRegistryRow = CType(CType(row.SourceObject, DataRowView).Row, CreditorRegistryDS.CreditorRegistryRow)

        ' State 0 and any value outside 1 to 4 show no icon.
        Select Case dataRow._registry_state

            Case 1
                Return ImgStoped
            ' For example, a row with state 2 gets the deleted icon, which is loaded from IconList
            ' only on the first such row.
            Case 2
                Return ImgDeleted
            Case 3
                Return ImgArchive
            Case 4
                Return ImgMoved
            Case Else
                Return Nothing
        End Select

    End Function

End Class
End Namespace
