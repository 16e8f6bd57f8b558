/*
 * Builds the preview model for the operating-information report on creditor claims for one manager
 * procedure. FillOperationInfo loads the manager procedure row, then the procedure row it points
 * to, and picks thousands or full units from the physical-person flag. It passes the row and that
 * flag to OperatingInfoXmlData. Header fields come from the loaded rows and the inherited
 * FillDebtor and FillCreditors, and registry formation and claim rows come from that data service.
 */
using System;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Model;
using OBVEVO.CaseBook.Xml;
using System.Linq;
using OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewService;
using OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentCreditorData;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels
{
    /// <summary>
    /// Класс по формированию xml с данными для метода  IManagerFacade.GenerateReportXml по отчету о (Оперативно-рабочая информация о требованиях кредиторов)
    /// </summary>
    public class OperatingInfoXmlPreview : OperatingInfoXmlBuilder
    {
        public CurrentCreditorData.Информация_для_превью_отчета_реестр_требований_кредиторов FillOperationInfo(Guid manProcId, bool isExtended)
        {
            #region Создаем основные структуры отчета

            var manProcDs = ManagerProcedureBO.GetByManProcId(manProcId);
            // Only the first row is used; an empty result throws here before anything is built.
            var manProcRow = manProcDs.ManagerProcedure[0];

            var procDs = ProcedureBO.GetById(manProcRow.procedure_id);
            var procRow = procDs.Procedure[0];

            //Признак процедуры в отношении физического лица
            var isProcedureExist = DBCommon.ProcedureForPhysical(manProcRow.procedure_id);

            //Признак вывода сумм в тысячах
            var isTheThousand = GenerationParametersPreviewService.IsThousand(isProcedureExist);

            // One shared units flag keeps formation figures and claim rows in the same scale.
            var requirementService = new OperatingInfoXmlData(manProcRow, isTheThousand);
            #endregion

            var operatingPreview = new CurrentCreditorData.Информация_для_превью_отчета_реестр_требований_кредиторов();

            // Report date is the current local date as two-digit day and month, then four-digit
            // year.
            operatingPreview.InformationOnDate = DateTime.Now.ToString("dd.MM.yyyy");
            operatingPreview.Debtor = FillDebtor(manProcRow.deptor_id);
            operatingPreview.Casenumber = manProcRow.verdict_def_id;
            operatingPreview.ProcedureType = procRow.shortname;
            operatingPreview.Features = string.Empty;
            operatingPreview.Creditors = FillCreditors(manProcId);
            operatingPreview.CreditorRegistryClaimsFormation = requirementService.FormationOfRequirements();
            // The sequence from RequestsDataSourse is materialized into the array the model
            // exposes.
            operatingPreview.CreditorRegistryClaims = requirementService.RequestsDataSourse().ToArray();

            return operatingPreview;
        }
    }
}
