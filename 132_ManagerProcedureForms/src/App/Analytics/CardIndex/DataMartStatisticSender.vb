' Turns a statistic section given as text into the DMStatisticSections enum and passes it to the
' main controller's datamart sender, both through the interface method and through a shared method
' that other bridges call directly.
Imports OBVEVO.Domain.Interfaces
Imports OBVEVO.UIBase

Namespace App.Analytics.CardIndex
    Public Class DataMartStatisticSender
        Implements IDataMartStatistic

        ''' <summary>
        ''' Casts the shared base controller instance to MainController on first use and caches it.
        ''' CType throws if that instance is of another type.
        ''' </summary>
        Private Shared ReadOnly Property GetController() As ManagerProcedureForms.MainController
            Get
                If _controller Is Nothing Then
                    _controller = CType(AMABaseController.Instance, ManagerProcedureForms.MainController)
                End If
                Return _controller
            End Get
        End Property

        Private Shared _controller As ManagerProcedureForms.MainController

        Public Sub DoSendStatistic(section As String) Implements IDataMartStatistic.DoSendStatistic
            SendStatisticBySection(section)
        End Sub

        Public Shared Sub SendStatisticBySection(section As String)
            Dim statisticSection As Global.Interop.Datamart.DMStatisticSections
            ' Names that do not parse are dropped without error. Enum.TryParse also accepts
            ' numeric text such as "504".
            If [Enum].TryParse(section, statisticSection) Then
                GetController.DoSendStatisticToDatamart(statisticSection, Nothing)
            End If
        End Sub

    End Class
End Namespace
