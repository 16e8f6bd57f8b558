using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using App.Calendar2;
using App.Clients;

namespace App.Bridge
{
  /// <summary>
  /// Обработчик вызовов из Js страницы календаря
  /// </summary>
  [ComVisible(true)]
  public class ScriptBridge
  {
    /// <summary>
    /// The dialog this bridge fills in and closes.
    /// </summary>
    private CalendarForm WebDocumentStatisticsInstance;

    public event StatusCallback Completed;

    internal ScriptBridge(CalendarForm dialog)
    {
      WebDocumentStatisticsInstance = dialog;
    }

    /// <summary>
    /// Метод обработчика элемента управления WebBrowser, 
    /// вызываемый из Js при подтверждении выбора
    /// </summary>
    /// <param name="regionSelection">Выбранный регион, 
    /// представленный в Json</param>
    /// <param name="calendarSettings">js-параметры, 
    /// представленные в Json</param>
    /// <param name="savedState">Сохраненное состояние страницы, 
    /// представленное в Json</param>
    public void Submit(string regionSelection, string calendarSettings, string savedState)
    {
      JavaScriptSerializer serializer = new JavaScriptSerializer();
      WebDocumentStatisticsInstance.Selection =
          serializer.Deserialize<RegionSelection>(regionSelection);
      WebDocumentStatisticsInstance.Settings =
          serializer.Deserialize<HtmlViewSettings>(calendarSettings);
      // Handlers run after the settings are replaced and before the saved state is read and the
      // dialog closes.
      Completed?.Invoke(WebDocumentStatisticsInstance.Settings.ShowHeader);
      WebDocumentStatisticsInstance.SavedSelection =
          string.IsNullOrEmpty(savedState) ? null : serializer.Deserialize<SavedState>(savedState);
      // Setting OK before Close lets the caller tell confirmation from the Cancel button.
      WebDocumentStatisticsInstance.DialogResult = DialogResult.OK;
      WebDocumentStatisticsInstance.Close();
    }

    /// <summary>
    /// Метод обработчика элемента управления WebBrowser, 
    /// возвращающий в Js настройки страницы
    /// </summary>
    /// <returns>Настройки, представленные в Json</returns>
    public string SerializeSettings()
    {
      JavaScriptSerializer serializer = new JavaScriptSerializer();
      WebDocumentStatisticsInstance.Settings.FixBackgroundColor(WebDocumentStatisticsInstance);
      return serializer.Serialize(WebDocumentStatisticsInstance.Settings);
    }
  }
}
