' Hosts the financial analysis web page in an embedded browser and acts as that page's scripting
' object. Through it, the page pulls JSON built by FinanalysisJsonBuilder and saves edited
' analyses back. It also relays list actions (create, open balances, properties, delete, clone) to
' the shared financial analysis controller as named commands. Actions on one analysis first put
' its id into FinancialAnalysisController.FinalaizID and then issue the command. Every entry point
' except the permission check catches and logs its exceptions, so nothing is thrown back into the
' page.
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.FA
Imports CreditorClaims

Namespace App.Payments
Public Class FinanalizWebBridge
  Inherits BrowserContentView
  Implements IExternalWebFinanaliz
  Implements OBVEVO.WebForms.IUserPermissionChecker
  Protected Overrides Property _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(FinanalizWebBridge))

  Public Sub New()
    IsShowInstruction = True
  End Sub

#Region "project code"

  Protected Overrides ReadOnly Property CurrentState As GridViewState
    Get
      ' A new InfoTextView is created on every read of this property.
      Return New InfoTextView(Me)
    End Get
  End Property


#End Region

#Region "Members"
#Region "IView Members"
	Public Overrides Sub LoadView(ByVal isChild As Boolean)

        ' This is set before navigating, so the page's script can reach this object's public
        ' members as soon as it loads.
        _browser.ObjectForScripting = Me
        ' The page loads only when the debtor, procedure and ManProcId ids are all set. Otherwise
        ' the browser is hidden, and neither the context menu nor the toolbar is set up.
        If AMAState.DebtorID <> Guid.Empty AndAlso AMAState.ManProcId <> Guid.Empty AndAlso
            AMAState.ProcedureID <> Guid.Empty Then
            Me._browser.Visible = True
            Me._browser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.FaWebAppIndexPath)

            AttachContextMenuHandler()

            InitToolbar()
        Else
            Me._browser.Visible = False
        End If
	End Sub

    ''' <summary>
    ''' The getter ignores any value passed to the setter and always returns the shared controller
    ''' instance, so every DoCommand below goes there.
    ''' </summary>
    Public Overrides Property Controller As OBVEVO.UIBase.IController
        Get
            Return FinancialAnalysisController.FAControllerInstance
        End Get
        Set(value As OBVEVO.UIBase.IController)
            MyBase.Controller = value
        End Set
    End Property

    Public Overrides Function GetViewContent() As String
    Return String.Empty
  End Function

  Public Overrides Function GetViewName() As String
    Return String.Empty
  End Function

  ''' <summary>
  ''' The page saves an analysis in the form GetFaByID gives it (FinanalysisJsonBuilder): its
  ''' parameters go to the analysis of the list (FinanalizBO), its balances to the balance rows of
  ''' their dates (FinanalizDataBO), line "1110" to column b1110.
  ''' </summary>
  Public Overrides Sub SaveToAMA(analysisJson As String) Implements IExternalWebFinanaliz.SaveJsonToDataBaseExternal
    Try
      ' An id that is not a valid GUID throws here; it is caught below and nothing is saved.
      Dim analysis = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.FA.App.АнализМодель)(analysisJson)
      Dim ds As OBVEVO.Data.FinanalizDS = OBVEVO.Data.BO.FA.FinanalizBO.GetById(New Guid(analysis.id))
      Dim row As OBVEVO.Data.FinanalizDS.FinanalizRow = ds.Finanaliz(0)
      ' When the parameters are missing, the analysis row is left as it is, but the balances are
      ' still processed.
      If analysis.Параметры IsNot Nothing Then
        row.name = analysis.Параметры.Наименование
        row.unit = analysis.Параметры.Единица_измерения
        row.refinancing_rate = analysis.Параметры.Ставка_рефинансирования
        row.active = analysis.Параметры.Учитывать_в_документах
        OBVEVO.Data.BO.FA.FinanalizBO.Update(ds)
      End If
      Dim data As OBVEVO.Data.FInanalizDataNbDS = OBVEVO.Data.BO.FA.FinanalizDataBO.GetList(row.finanaliz_id)
      ' Missing balances are treated as an empty list, so the data set is written back unchanged.
      For Each primary In If(analysis.Первичные_балансы, New List(Of OBVEVO.Domain.FA.App.ПервичныеБалансыМодель))
        For Each line As OBVEVO.Data.FInanalizDataNbDS.FinanalizDataNbRow In data.FinanalizDataNb
          ' Rows are matched by date text. The row date is formatted as day.month.year with
          ' two-digit day and month and must equal the page's date string exactly. A balance with
          ' no matching row is skipped without error.
          If line.date_pick.ToString("dd.MM.yyyy") <> primary.Дата Then Continue For
          For Each cell In primary.Строки
            ' Line codes with no matching column are dropped silently instead of failing the save.
            If data.FinanalizDataNb.Columns.Contains("b" & cell.Key) Then line("b" & cell.Key) = cell.Value
          Next
        Next
      Next
      ' All changed rows are saved in one Update call, which runs even when nothing matched.
      OBVEVO.Data.BO.FA.FinanalizDataBO.Update(data)
    Catch ex As Exception
      ' Only the message is logged, and the page receives no sign that the save failed.
      _log.ErrorFormat("Ошибка при сохранении Финанализа {0}", ex.Message)
    End Try
  End Sub

#End Region


#Region "External  Region "

  Public Function GetJsonContentForWebPartExternal() As String Implements IExternalWebFinanaliz.GetJsonContentForWebPartExternal
    ' If building fails, the page receives an empty array instead of an error.
    Dim json As String = "[]"
    Try
      _log.InfoFormat("GetJsonContentForWebPartExternal")

      ' A fresh builder is created from the current session state on every call.
      Dim builder As New FinanalysisJsonBuilder(AMAState.ManProcId, WorkspaceState.CurrentManagerId, AMAState.DebtorID, WorkspaceState.CurrentUser.Id)
      json = builder.SerializePreconstructs()
    Catch ex As Exception
      _log.ErrorFormat("GetJsonContentForWebPartExternal error : {0}", ex.Message)
    End Try

    Return json

  End Function

  Public Function GetFaByID(id As String) As String Implements IExternalWebFinanaliz.GetFaByID
    ' The page receives an empty object when the builder throws.
    Dim json As String = "{}"
    Try
      _log.InfoFormat("GetFaByID")

      Dim builder As New FinanalysisJsonBuilder(AMAState.ManProcId, WorkspaceState.CurrentManagerId, AMAState.DebtorID, WorkspaceState.CurrentUser.Id)
      json = builder.SerializeAnalysisById(id)
    Catch ex As Exception
      _log.ErrorFormat("GetFaByID error : {0}", ex.Message)
    End Try

    Return json
  End Function

  Public Sub DoNewFinanalizExternal() Implements IExternalWebFinanaliz.DoNewFinanalizExternal
    Try
      ' This command takes no id, so FinalaizID keeps whatever value it had before.
      Controller.DoCommand("NewFinanaliz")

    Catch ex As Exception
      _log.ErrorFormat("Ошибка при создании финанализа {0}", ex.Message)
    End Try
  End Sub

  Public Sub DoFinanalizDataExternal(id As String) Implements IExternalWebFinanaliz.DoFinanalizDataExternal
    Try
      ' A malformed id throws before the shared id is changed, so no command runs.
      FinancialAnalysisController.FinalaizID = New Guid(id)

      Controller.DoCommand("FinanalizData")
    Catch ex As Exception
      _log.ErrorFormat("Ошибка при открытии балансов Финанализа {0} \nID: {1}", ex.Message, id)
    End Try
  End Sub

  Public Sub DoFinanalizPropsExternal(id As String) Implements IExternalWebFinanaliz.DoFinanalizPropsExternal
    Try
      FinancialAnalysisController.FinalaizID = New Guid(id)
      Controller.DoCommand("ShowFinanalizProps")

    Catch ex As Exception
      ' This handler, like the delete and clone handlers, logs failures at Debug level, while the
      ' other handlers log at Error.
      _log.DebugFormat("Ошибка при изменении параметров Финанализа {0} \nID: {1}", ex.Message, id)
    End Try
  End Sub

  Public Sub DoDeleteFinanalizExternal(id As String) Implements IExternalWebFinanaliz.DoDeleteFinanalizExternal
    Try
      FinancialAnalysisController.FinalaizID = New Guid(id)
      Controller.DoCommand("DeleteFinanaliz")
    Catch ex As Exception
      _log.DebugFormat("Ошибка при удалении Финанализа {0} \nID: {1}", ex.Message, id)
    End Try
  End Sub

  Public Sub DoCloneFinanalizExternal(id As String) Implements IExternalWebFinanaliz.DoCloneFinanalizExternal
    Try
      FinancialAnalysisController.FinalaizID = New Guid(id)
      Controller.DoCommand("CloneFinanaliz")
    Catch ex As Exception
      _log.DebugFormat("Ошибка при клонировании Финанализа {0} \nID: {1}", ex.Message, id)
    End Try
  End Sub

  Public Function IsOperationAvailable(operation As String) As Boolean Implements OBVEVO.WebForms.IUserPermissionChecker.IsOperationAvailable
    If Not OBVEVO.Common.Common.g_IsEnterprise Then Return True
    ' Outside the enterprise edition everything is allowed; otherwise the current user's right to
    ' the named operation in the project group is checked.
    Dim _operation = operation
    Return PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, _operation)
  End Function

#End Region
#End Region
End Class
End Namespace
