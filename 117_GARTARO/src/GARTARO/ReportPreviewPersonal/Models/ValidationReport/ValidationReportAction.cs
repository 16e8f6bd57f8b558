namespace GARTARO.ReportPreviewPersonal.Models.ValidationReport
{
  using System.Runtime.CompilerServices;

  /// <summary>
  /// Перечисление действий окна о проверке
  /// </summary>
  public enum ValidationReportAction
  {
    /// <summary>
    /// Перечисленное действие отсутствует
    /// </summary>
    None,

    /// <summary>
    /// Не сохранять отчет
    /// </summary>
    DontSavingReport,

    /// <summary>
    /// Сохранить отчет в любом случае
    /// </summary>
    SaveReportAnyway,

    /// <summary>
    /// Отменить процесс сохранения отчета
    /// </summary>
    CancelReportSavingProcess
  }
}
