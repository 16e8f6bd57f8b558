' NDS wizard control that only adds a settable manproc id to the base control.
Imports OBVEVO.Common

Namespace OBVEVO.Interop
Public Class UCMassaNDS
    Inherits Economic.Objects.Massa.UCMassaNDS

#Region "Properties"

    Public Property _manproc_id As Guid

#End Region

#Region "Constructors"

    Public Sub New(manproc_id As Guid)
        _manproc_id = manproc_id
    End Sub

#End Region
End Class
End Namespace
