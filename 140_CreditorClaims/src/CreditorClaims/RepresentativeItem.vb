' Wraps one representative data row for display in a list. It exposes the row and its name, plus a
' status text that is worked out once when the object is built.
Option Strict On
Imports log4net
Imports OBVEVO.Data
Namespace CreditorClaims
Public Class RepresentativeItem
    Private ReadOnly Log As ILog = LogManager.GetLogger("RepresentativeView")


    Public ReadOnly Property Row() As AssemblyRepresentativeDS.AssemblyRepresentativeRow
        Get
            Return _row
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _row.name
        End Get
    End Property

    Public ReadOnly Property StatusText() As String
        Get
            Return _statusText
        End Get
    End Property

#Region "AMA 8"
    Private ReadOnly _row As AssemblyRepresentativeDS.AssemblyRepresentativeRow
    Private _statusText As String = ""
#End Region

    ''' <summary>
    ''' If the status lookup throws, the error is logged and StatusText stays an empty string, so a
    ''' bad status never stops the item from being created.
    ''' </summary>
    Public Sub New(ByVal itemRow As AssemblyRepresentativeDS.AssemblyRepresentativeRow)
        _row = itemRow
        Try
            _statusText = BO.AssemblyRepresentativeBO.GetTextStatus(CType(_row.status, BO.StatusRepr), _row.custom_status)
        Catch ex As Exception
            Log.Error(ex)
        End Try
    End Sub

End Class
End Namespace
