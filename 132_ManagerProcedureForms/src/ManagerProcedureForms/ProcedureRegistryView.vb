' A grid section view for a registry. When built with the legend flag it shows a bottom panel of
' icon-and-caption entries, and it recreates that panel on every BuildView. BuildView also gives
' Boolean columns their own cell viewer. RefreshView shows an alert instead of refreshing when a
' debtor procedure is selected whose debtor is not flagged as a builder. The nested comparer
' orders values by the digits that follow their first character.
Imports System.Xml.Serialization
Imports OBVEVO.DataExchange.Datamart
Imports OBVEVO.DataExchange.Datamart.Export
Imports OBVEVO.DataExchange.Datamart.Interfaces
Imports OBVEVO.Domain
Imports OBVEVO.FileStore.Core.Interfaces
Imports OBVEVO.WebForms

Namespace ManagerProcedureForms
Public Class ProcedureRegistryView
    Inherits GridSectionControl
    'Реестр требований о передаче жилых помещений глава IX Закона о банкротстве

    Public Sub New(ByVal showLegend As Boolean)
        MyBase.New()
        ' Set after the base constructor so the base setup cannot overwrite it.
        Me.IsShowInstruction = True
        If showLegend Then
            ' BuildView checks this panel's visibility to decide whether to rebuild the legend.
            ShowLegendPanel()
        End If
    End Sub

    Private Sub ShowLegendPanel()
        Me.pnlBodyBottom.Visible = True
    End Sub

    Public Overrides Sub BuildView(ByVal reload As Boolean)
        MyBase.BuildView(reload)

        ' Runs after the base build, so the columns already exist and can have their Boolean cell
        ' viewer replaced.
        For Each col As Xceed.Grid.Column In Me.ContentViewGrid.Grid.Columns
            If col.DataType Is GetType(Boolean) Then
                col.CellViewer = New OBVEVO.UIBase.BooleanSimpleViewer
            End If
        Next

        If Me.pnlBodyBottom.Visible Then
            ' Disposing a child control removes it from its parent's collection, so the loop walks
            ' a copied array instead of the live collection.
            Dim oldControls(Me.pnlBodyBottom.Controls.Count - 1) As Control
            Me.pnlBodyBottom.Controls.CopyTo(oldControls, 0)
            For Each oldControl As Control In oldControls
                Dim oldFont As Drawing.Font = Nothing
                ' Each legend label gets its own Font from AddLegendEntry. A font that is the
                ' panel's own object is left alone, so the panel never loses its font.
                If TypeOf oldControl Is Label AndAlso oldControl.Font IsNot Me.pnlBodyBottom.Font Then
                    oldFont = oldControl.Font
                End If
                oldControl.Dispose()
                If oldFont IsNot Nothing Then
                    oldFont.Dispose()
                End If
            Next
            ' Emptying the panel before re-adding keeps repeated BuildView calls from stacking
            ' duplicate entries.
            Me.pnlBodyBottom.Controls.Clear()
            AddLegendIcons()
        End If
    End Sub

    Private Sub AddLegendIcons()
        ' Every control docks Right, so the order of these calls sets the order of the entries
        ' across the panel.
        ProcedureRegistryView.AddLegendEntry(Me.pnlBodyBottom, OBVEVO.UIBase.IconList.GetImage("linked.png"), " – совместное")
        ProcedureRegistryView.AddLegendEntry(Me.pnlBodyBottom, OBVEVO.UIBase.IconList.GetImage("archive.png"), " – архивное")
        ProcedureRegistryView.AddLegendEntry(Me.pnlBodyBottom, OBVEVO.UIBase.IconList.GetImage("stoped.png"), " – невключенное")
        ProcedureRegistryView.AddLegendEntry(Me.pnlBodyBottom, OBVEVO.UIBase.IconList.GetImage("deleted.png"), " – исключенное")
    End Sub

    Public Shared Sub AddLegendEntry(ByVal panel As Panel, ByVal image As Drawing.Image, ByVal text As String)
        Dim pictrueBox As New PictureBox
        pictrueBox.Image = image
        pictrueBox.Dock = DockStyle.Right
        pictrueBox.SizeMode = PictureBoxSizeMode.CenterImage
        ' Sizing to the preferred width keeps the right-docked box only as wide as its image.
        pictrueBox.Width = pictrueBox.PreferredSize.Width
        panel.Controls.Add(pictrueBox)
        Dim label As New Label
        label.Text = text
        label.Dock = DockStyle.Right
        label.Font = New Drawing.Font("Segoe UI", 9)
        label.ForeColor = Drawing.Color.FromArgb(109, 109, 138)
        label.TextAlign = Drawing.ContentAlignment.MiddleLeft
        label.Padding = New Padding(0, 0, 6, 0)
        ' The width covers the text plus the 6-pixel right padding that separates this entry from
        ' the next.
        label.Width = label.PreferredSize.Width
        panel.Controls.Add(label)
    End Sub

    Public Overrides Sub RefreshView()
        If Me.AMAState.IsProcedureDependent AndAlso
                Me.AMAState.IsDebtorProcedureSelected AndAlso
                Not Me.AMAState.IsBuilderDeptor Then
            lblProcedureAlert.Text = "Реестр требований о передаче жилых помещений доступен только для процедур банкротства должников-застройщиков."
            Me.ShowProcedureAlert(True)
        Else
            ' Clears any earlier alert text before the normal refresh.
            lblProcedureAlert.Text = ""
            MyBase.RefreshView()
        End If
    End Sub

    Public Class NumericPrefixComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim first As Long = Me.ParseNumber(x.ToString)
            Dim second As Long = Me.ParseNumber(y.ToString)
            ' IIf returns an Object, which is converted back to Integer. Equal numbers compare as
            ' 0.
            Return IIf(first < second, -1, IIf(first = second, 0, 1))
        End Function

        Private Function ParseNumber(ByVal value As String) As Long
            ' Digit scanning starts after the first character. For "A12b" it reads "12" and gives
            ' 12. "A", an empty string or a digit run too large for Long all fail to convert and
            ' give 0.
            Dim index As Integer = 1
            While index < value.Length AndAlso Char.IsDigit(value(index))
                index += 1
            End While
            Try
                Return Convert.ToInt64(value.Substring(1, index - 1))
            Catch
                Return 0
            End Try
        End Function
    End Class
End Class
End Namespace
