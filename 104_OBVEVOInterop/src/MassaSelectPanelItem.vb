' Offers four import panels for one procedure and picks the panel that handles a given item type.
Namespace OBVEVO.Interop
Public Class MassaSelectPanelItem
    Implements GALRIRIX.Economic.Import.ISelectPanelItem

    Public Property _manproc_id As Guid
    Private _panels As GALRIRIX.Economic.Import.PanelItem()
    Public Sub New(manproc_id As Guid)
        _manproc_id = manproc_id
        ' The panels are created once here and Panels returns these same instances, so changing
        ' _manproc_id afterwards does not reach them.
        _panels = {New UCMassaObject(_manproc_id), New UCMassaNDS(_manproc_id), New UCMassaCash(_manproc_id), New UCMassaDeptorsDebt(_manproc_id)}
    End Sub
    Public ReadOnly Property Panels() As GALRIRIX.Economic.Import.PanelItem() Implements GALRIRIX.Economic.Import.ISelectPanelItem.Panels
        Get
            Return _panels
        End Get
    End Property

    Public Function SelectPanel(type As System.Type) As GALRIRIX.Economic.Import.PanelItem Implements GALRIRIX.Economic.Import.ISelectPanelItem.SelectPanel
        ' Matches by Type identity and returns the first panel in array order, or Nothing when no
        ' panel handles the type.
        Return Panels.FirstOrDefault(Function(d) d.CurrentType Is type)
    End Function
End Class
End Namespace
