' Provides the grid view for the registry of transfer claims, with an optional bottom legend that
' explains the row icons. The constructor's flag only sets the legend panel's visibility, and
' LoadInterface later checks that visibility to decide whether to rebuild the legend. RefreshView
' hides the registry behind an alert for debtor procedures that do not match the required type. A
' nested comparer orders values by the number that follows their first character.
Imports OBVEVO.Domain
Imports OBVEVO.UIBase
Imports System.Windows.Forms

Namespace CreditorClaims
''' <summary>
''' Представляет собой реализацию модуля Реестр требований о передаче для списка и карточки
''' </summary>
Public Class RegistryRequirementView
    Inherits ExtGridControl
    Sub New(ByVal showEfrsbList As Boolean)
        MyBase.New()
        IsShowInstruction = True
        ' The panel's visibility is the only record of this flag, so LoadInterface reads it back
        ' instead of keeping a field.
        If showEfrsbList Then InitEfrsbList()
    End Sub
#Region "ЕФРСБ"

    Private Sub InitEfrsbList()
        pnlBodyBottom.Visible = True
    End Sub
#End Region

    Public Overrides Sub LoadInterface(ByVal keepIdentification As Boolean)
        MyBase.LoadInterface(keepIdentification)

        'здесь уже колонки сформированы
        For Each column As Xceed.Grid.Column In
            ContentViewGrid.Grid.Columns
            ' Only columns typed exactly as Boolean get the simple viewer, and all other columns
            ' keep what the base load assigned.
            If column.DataType Is GetType(Boolean) Then
                column.CellViewer = New BooleanSimpleViewer
            End If
        Next

        ' The panel is visible only when the control was built with showEfrsbList.
        If pnlBodyBottom.Visible = True Then
            ' Clearing first stops repeated loads from adding the legend twice. The removed
            ' icons, labels and label fonts are disposed.
            For Each oldControl As Control In pnlBodyBottom.Controls.Cast(Of Control)().ToArray()
                ' A label's font is taken only when it differs from the panel's, so a font shared
                ' with the panel is never disposed.
                Dim oldFont As Font = If(TypeOf oldControl Is Label AndAlso oldControl.Font IsNot pnlBodyBottom.Font, oldControl.Font, Nothing)
                oldControl.Dispose()
                oldFont?.Dispose()
            Next
            pnlBodyBottom.Controls.Clear()
            InitInfoTypes()
        End If


    End Sub

    'Присуждает типам изображения
    Private Sub InitInfoTypes()
        AddLegendItem(pnlBodyBottom, IconList.GetImage(
            "linked.png"
            ), " – совместное")
        AddLegendItem(pnlBodyBottom, IconList.GetImage(
            "archive.png"
            ), " – архивное")
        AddLegendItem(pnlBodyBottom, IconList.GetImage(
            "stoped.png"
                               ), " – невключенное")
        AddLegendItem(pnlBodyBottom, IconList.GetImage(
            "deleted.png"
            ), " – исключенное")
    End Sub
    ''' <summary>
    ''' Добавляет на панель информацию о цветовых выделениях строк реестра
    ''' </summary>
    Public Shared Sub AddLegendItem(
        ByVal pnlBodyBottom As Panel,
        ByVal icon As Image, ByVal caption As String)
        Dim pic As New PictureBox()
        pic.Image = icon
        pic.Dock = DockStyle.Right
        pic.SizeMode = PictureBoxSizeMode.CenterImage
        ' Sizing to the preferred width keeps each docked picture as narrow as its image.
        pic.Width = pic.PreferredSize.Width

        pnlBodyBottom.Controls.Add(pic)

        Dim lbl As New Label()
        lbl.Text = caption
        lbl.Dock = DockStyle.Right
        ' Each label gets its own font, which is why LoadInterface disposes label fonts when it
        ' rebuilds the legend.
        lbl.Font = New Font("Segoe UI", 9)
        lbl.ForeColor = Color.FromArgb(109, 109, 138)
        lbl.TextAlign = ContentAlignment.MiddleLeft
        lbl.Padding = New Padding(0, 0, 6, 0)
        ' The preferred width is read after the text, font and padding are set, so it includes the
        ' 6-pixel right gap.
        lbl.Width = lbl.PreferredSize.Width

        pnlBodyBottom.Controls.Add(lbl)
    End Sub


    ''' <summary>
    ''' Обновляет элементы управления
    ''' </summary>
    Public Overrides Sub RefreshView()

        ' Exit Sub skips the base refresh, so the grid is not reloaded while the alert is shown.
        If AMAState.IsProcedureDependent AndAlso AMAState.IsDebtorProcedureSelected AndAlso Not AMAState.IsBuilderDeptor Then
            lblProcedureAlert.Text = "Реестр требований о передаче жилых помещений доступен только для процедур банкротства должников-застройщиков."
            ShowProcedureAlert(True)
            Exit Sub
        End If
        ' Clearing the text here stops an earlier alert from staying after the procedure changes.
        Me.lblProcedureAlert.Text = ""
        MyBase.RefreshView()
    End Sub

#Region "Сортировка"
    Public Class NumericSuffixComparer
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' The first character is skipped and the digits directly after it are read, so "A12b"
            ' gives 12. For "A", an empty string or a number too large for Long, the conversion
            ' fails and the value is 0.
            Dim x1 As Long = GetNumFromRank(x.ToString)
            Dim x2 As Long = GetNumFromRank(y.ToString)
            ' A tie returns 0, so values with equal numbers but different prefixes count as equal.
            Return IIf(x1 < x2, -1, IIf(x1 = x2, 0, 1))
        End Function

        Private Function GetNumFromRank(ByVal strRank As String) As Long
            Dim id As Long

            Dim i As Integer = 1
            While i < strRank.Length AndAlso Char.IsDigit(strRank(i))
                i = i + 1
            End While

            Try
                id = Convert.ToInt64(strRank.Substring(1, i - 1))
            Catch
                id = 0
            End Try

            Return id
        End Function
    End Class
#End Region

End Class
End Namespace
