Imports System.Web.Script.Serialization
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Deals
Imports OBVEVO.Domain.Search
Imports Interop.Datamart
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces

Namespace ManagerProcedureForms

  ''' <summary>
  ''' Bridge between the deals analysis page and the application; DealsForm sets it as the browser's
  ''' ObjectForScripting, so its public members are called from the page script.
  ''' </summary>
  Public Class DealsBridge
    Implements IDealsExternal

    Private _dealsExternal As DealsDocumentController

    Public Sub New()
      ' Without an owner form, the dialogs that the controller opens are shown with no parent.
      _dealsExternal = New DealsDocumentController(Nothing)
    End Sub


    Public Sub New(owner As Form)
      _dealsExternal = New DealsDocumentController(owner)
    End Sub

#Region "Интерфейс сборки WebForms"


    ''' <summary>
    ''' Метод для логгирования действий в js
    ''' </summary>
    ''' <param name="_message">Сообщение для лога</param>
    Public Sub Trace(ByVal _message As String) _
      Implements IDealsExternal.Trace
      _dealsExternal.LogJsError(_message)
    End Sub


    ''' <summary>
    ''' Метод запускает формирование документа и передает все сделки
    ''' </summary>
    ''' <param name="contentJson">Данные сделок в виде JSON</param>
    ''' <param name="category">Вид заявления</param>
    Public Sub GenerateReportContent(ByVal contentJson As String, ByVal category As Integer) _
      Implements IDealsExternal.GenerateReportContent
      _dealsExternal.GenerateReport(contentJson, category)
    End Sub

    ''' <summary>
    ''' Метод для сохранения содержания в БД
    ''' </summary>
    ''' <param name="json">Содержание в виде JSON </param>
    ''' <remarks></remarks>
    Public Sub SaveReportToDb(ByVal json As String) _
      Implements IDealsExternal.SaveReportToDb
      _dealsExternal.SaveDealsJson(json)
    End Sub

    ''' <summary>
    ''' Метод возвращает содержание из БД
    ''' </summary>
    ''' <returns>Содержание в виде JSON</returns>
    Public Function GetContent() As String _
      Implements IDealsExternal.GetContent
      Return _dealsExternal.LoadDealsJson()
    End Function

    ''' <summary>
    ''' Событие создания сделки
    ''' </summary>
    Public Sub OnCreateNewDeal() _
      Implements IDealsExternal.OnCreateNewDeal

      ' The instance is cast to MainController directly, so this throws if the application
      ' controller is of another type.
      Dim amaController = CType(AMABaseController.Instance, MainController)
      ' Only creating a deal goes to the datamart statistics as well; the other deal events go to
      ' Google Analytics only.
      amaController.DoSendStatisticToDatamart(DMStatisticSections.CreateDeal, Nothing)
      GoogleAnalytics.Instance().SendAction("Анализ сделок", "Сделки", "Добавление сделки")
    End Sub

    ''' <summary>
    ''' Событие изменения сделки
    ''' </summary>
    Public Sub OnEditDeal() _
      Implements IDealsExternal.OnEditDeal

      GoogleAnalytics.Instance().SendAction("Анализ сделок", "Сделки", "Редактирование сделки")
    End Sub
    ''' <summary>
    ''' Событие удаления сделки
    ''' </summary>
    Public Sub OnDeleteDeal() _
      Implements IDealsExternal.OnDeleteDeal

      GoogleAnalytics.Instance().SendAction("Анализ сделок", "Сделки", "Удаление сделки")
    End Sub
    ''' <summary>
    ''' Событие удаления нескольких сделок
    ''' </summary>
    ''' <param name="count">Количество удаленных сделок</param>
    Public Sub OnDeleteDeals(ByVal count As Integer) _
        Implements IDealsExternal.OnDeleteDeals
      ' Sends one event per deleted deal, so the totals match single deletions; a count of zero or
      ' less sends nothing.
      For index As Integer = 1 To count
        GoogleAnalytics.Instance().SendAction("Анализ сделок", "Сделки", "Удаление сделки")
      Next

    End Sub

    ''' <summary>
    ''' Событие настройки расчетов по сделкам
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OnSettlementsForDeal() _
      Implements IDealsExternal.OnSettlementsForDeal

      GoogleAnalytics.Instance().SendAction("Анализ сделок", "Сделки", "Расчеты по сделке")
    End Sub

    ''' <summary>
    ''' Событие открытия документов по фиктивному должнику
    ''' </summary>
    ''' <param name="docCode">Код документа</param>
    ''' <remarks></remarks>
    Public Sub OpenFictiousBankruptcyDoc(ByVal docCode As Integer) _
      Implements IDealsExternal.OpenFictiousBankruptcyDoc

      _dealsExternal.OpenDocument(docCode)

    End Sub
    ''' <summary>
    ''' Проверка, является ли процедура процедурой физического лица
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsPhysicsProcedure() As Boolean _
        Implements IDealsExternal.IsPhysicsProcedure

      Return _dealsExternal.IsPhysicsProcedureKind()
    End Function


    Public Function GetSearchOptions() As String _
      Implements IDealsExternal.GetSearchOptions
      Try
        Dim token = String.Empty
        Dim searchAvailible = True
        ' A missing or unreadable license is not an error here: the token stays empty and search
        ' is reported as unavailable.
        Try

          token = LicenseManager2.CurrentLicense.license_id
        Catch ex As Exception
          searchAvailible = False
        End Try
        Dim ver = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
        ' The license token goes into the query string, and %QUERY stays literal because this code
        ' never puts the search text in.
        Dim searchUrl = $"{OBVEVO.Common.Settings.Instance.ALinkAnalytics}/rest/company?auth_token={token}&query=%QUERY&limit=40&offset=0&ver={ver}&options[category]=&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]="
        ' Compared with the local time, so support counts as active up to and including the moment
        ' it expires.
        Dim supportIsActive = WorkspaceState.MaxSupportDate >= Date.Now
        Return JsonConvert.SerializeObject(New SearchSettings With {
                                            .Token = token, .SearchUrl = searchUrl, .SupportIsActive = supportIsActive, .SearchAvailable = searchAvailible, .Version = ver})
      Catch
        Return JsonConvert.SerializeObject(New SearchSettings With {.Token = String.Empty, .SearchUrl = String.Empty, .SupportIsActive = False, .SearchAvailable = False, .Version = String.Empty})
      End Try
    End Function

#End Region

  End Class

End Namespace
