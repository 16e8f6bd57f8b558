/*
 * Shows a modal dialog for a validation report and returns the model the user confirmed. It also
 * builds a ValidationReportModel, with debtor names, a short procedure code and unverified data,
 * from a finished report model and its settings.
 */
using GARTARO.ReportPreviewPersonal.Forms;
using GARTARO.ReportPreviewPersonal.Models.ValidationReport;
using GARTARO.ReportPreviewPersonal.Report;
using System.Windows.Forms;

namespace GARTARO.ReportPreviewPersonal.Controllers
{
    public class ValidationReportController
    {
        public static ValidationReportModel OpenFormValidationReportInfo(ValidationReportModel validationModel,
            FormValidationReportInfo.FormValidationReportInfoSetting settings = null, IWin32Window owner = null)
        {
            using (var formValidationReport = new FormValidationReportInfo(validationModel, settings))
            {
                // Only OK returns the model read from the form. Any other result returns null. The
                // form is disposed after the model is read.
                if (formValidationReport.ShowDialog(owner) == DialogResult.OK)
                {
                    return formValidationReport.GetValidationModel;
                }

                return null;

            }
        }

        //стало надобным для отображения этих данных в плашке строки отчета
        public static ValidationReportModel GetValidationReportModel(Информация_для_отчета_АУ reportModel, ManagerReportSettings reportSettings)
        {
            var validationReportModel = new ValidationReportModel();
            // The null-conditional operators yield null names when the report or its debtor is
            // missing.
            validationReportModel.DebtorName = reportModel?.Должник?.Наименование;
            validationReportModel.DebtorShortName = reportModel?.Должник?.Сокращенное_наименование;
            validationReportModel.ProcedureShortName = GetProcedureShortName(reportModel);
            validationReportModel.UnverifiedData = ValidationReportData.GetValidationInfos(reportModel, reportSettings);

            return validationReportModel;
        }

        private static string GetProcedureShortName(Информация_для_отчета_АУ reportModel)
        {
            // RD is tested before UD. Anything that is neither is reported as РИ.
            if (reportModel.IsRD())
                return "РД";
            if (reportModel.IsUD())
                return "УД";
            return "РИ";
        }
    }
}
