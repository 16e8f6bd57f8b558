' User control around a representatives grid whose loaders hand off to that grid for the general
' view, for one procedure, or for one assembly within a procedure.
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO
Imports GARTARO.Common
Imports Xceed.Grid
Imports GARTARO.Domain

Namespace CreditorClaims
Public Class RepresentativeListView2

#Region "Private variables and property"
    Public Sub New()
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

    End Sub

#End Region

#Region "Public Method"

    Public Sub LoadRepresentatives(ByVal TypeEmployerList As AssemblyType)
        grid.LoadView()
    End Sub

    Public Sub LoadByProcId(ByVal procId As Guid)
        grid.LoadForProcedure(procId)
    End Sub

    Public Sub LoadByIds(ByVal procId As Guid, ByVal assemblyId As Guid, ByVal flag As Boolean)
        grid.LoadForAssembly(procId, assemblyId, flag)
    End Sub

    ''' <summary>
    ''' Empties the rows currently shown without reloading; one of the Load methods refills the
    ''' grid.
    ''' </summary>
    Public Sub ClearRows()
        grid.ObjectListGrid.Grid.DataRows.Clear()
    End Sub

#End Region
End Class
End Namespace
