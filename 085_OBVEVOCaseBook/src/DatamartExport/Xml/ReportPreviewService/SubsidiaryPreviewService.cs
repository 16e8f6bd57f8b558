/*
 * Builds preview rows for persons brought to subsidiary liability in one manager procedure, with
 * claim amounts scaled to roubles or thousands. GetSubsidiaryList first adds entries stored as
 * JSON on the procedure row, sorted by claim date and then name. It then adds one row per
 * prosecution record, numbering all rows from 1 in that order. Each AddRow overload appends a
 * formatted row and adds the rounded claim to a running sum. A final row numbered 0 carries that
 * sum.
 */
using OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.SubsidiaryData;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Model.Procedures;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;

namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewService
{
    public class SubsidiaryPreviewService
    {
        Guid _manProcID { get; set; }
        /// <summary>
        /// Set together in the constructor: in thousands the divisor is 1000 with three decimals
        /// and '{0:0.000}', otherwise it is 1 with two decimals and '{0:0.00}'. Keeping them in
        /// step gives rows and total the same unit.
        /// </summary>
        int _divisor { get; set; }
        string _formatTemplate { get; set; }
        int _roundDecimals { get; set; }


        public SubsidiaryPreviewService(Guid manProcID, bool isThousand)
        {
            _manProcID = manProcID;
            _divisor = isThousand ? 1000 : 1;
            _formatTemplate = isThousand ? "{0:0.000}" : "{0:0.00}";
            _roundDecimals = isThousand ? 3 : 2;
        }

        /// <summary>Возвращает информацию о привлеченных лицах по менеджер процедуре с общей суммой требований</summary>
        public List<SubsidiaryModel> GetSubsidiaryList()
        {
            var procedureInfo = ManagerProcedureBO.GetByManProcId(_manProcID);
            var subsidiary = ProsecutionBO.GetAllProsecutions(_manProcID);
            var subsidiaryList = new List<SubsidiaryModel>();
            // Both sources share this counter, so two JSON entries make the prosecution rows start
            // at 3.
            var i = 1;
            // Each claim is rounded to the reporting precision before it is added, so the total is
            // the sum of rounded amounts.
            decimal SumClaimPrevProcedur = 0;
            
            if (procedureInfo.ManagerProcedure.Count > 0)
            {
                List<SubsidiaryInfo> subs;
                if (!string.IsNullOrEmpty(procedureInfo.ManagerProcedure[0].subsidiary))
                {
                    subs = new JavaScriptSerializer().Deserialize<List<SubsidiaryInfo>>(procedureInfo.ManagerProcedure[0].subsidiary);
                }
                else
                {
                    subs = new List<SubsidiaryInfo>();  
                }
                if (subs != null && subs.Count > 0)
                {
                    // OrderBy on a nullable date puts entries without a date first, and ties are
                    // broken by name.
                    subs = subs.OrderBy(x => x.ДатаТребований).ThenBy(x => x.ПривлечённыеЛица).ToList();
                    foreach (var sub in subs)
                    {
                        AddRow(ref subsidiaryList,ref SumClaimPrevProcedur, sub,i);
                        i++;
                    }
                }
            }
            if (subsidiary.Prosecution.Count > 0)
            {
                foreach (var sub in subsidiary.Prosecution)
                {
                    AddRow(ref subsidiaryList, ref SumClaimPrevProcedur, sub, i);
                    i++;
                }
            }

            // Number 0 marks the total row; its name, date and result are left unset.
            var total = new SubsidiaryModel
            {
                Номер = 0,
                СуммаТребований = string.Format(_formatTemplate, SumClaimPrevProcedur)
            };

            subsidiaryList.Add(total);

            return subsidiaryList;
        }

        /// <summary>
        /// Joins lastname with the first and middle names, when present, separated by single
        /// spaces.
        /// </summary>
        private void AddRow(ref List<SubsidiaryModel> list,ref decimal ClaimSumPrevProc, ProsecutionDS.ProsecutionRow sub, int i)
        {
            var lastname = sub.lastname;

            if (!sub.IsfirstnameNull()) lastname = lastname + " " + sub.firstname;

            if (!sub.IsmiddlenameNull()) lastname = lastname + " " + sub.middlename;

            if (!sub.Isclaim_sumNull())
            {
                // Example in thousands: a claim of 1234567.891 becomes 1234.567891, which rounds
                // to 1234.568 before it is added to the total.
                ClaimSumPrevProc += Math.Round(sub.claim_sum / _divisor, _roundDecimals, MidpointRounding.AwayFromZero);
            }

            var obj = new SubsidiaryModel
            {
                ПривлечённыеЛица = lastname,
                ДатаТребований = !sub.Issend_dateNull() ? sub.send_date.ToShortDateString() : string.Empty,
                Номер = i,
                СуммаТребований = !sub.Isclaim_sumNull() ? string.Format(_formatTemplate, sub.claim_sum / _divisor) : string.Format(_formatTemplate, 0),
                Результат = !sub.Isprosecution_resultNull() ? sub.prosecution_result : string.Empty
            };

            list.Add(obj);
        }

        /// <summary>
        /// Builds the same row from a JSON entry, using the name and result as stored. The row is
        /// added before the running sum is updated.
        /// </summary>
        private void AddRow(ref List<SubsidiaryModel> list, ref decimal ClaimSumPrevProc, SubsidiaryInfo sub, int i)
        {
            var obj = new SubsidiaryModel
            {
                ПривлечённыеЛица = sub.ПривлечённыеЛица,
                ДатаТребований = sub.ДатаТребований == null ? string.Empty : sub.ДатаТребований.Value.ToShortDateString(),
                Номер = i,
                СуммаТребований = sub.СуммаТребований == null ? string.Format(_formatTemplate, 0) : string.Format(_formatTemplate, sub.СуммаТребований / _divisor),
                Результат = sub.Результат
            };

            list.Add(obj);

            if (sub.СуммаТребований != null)
            {
                ClaimSumPrevProc += Math.Round(sub.СуммаТребований.Value / _divisor, _roundDecimals, MidpointRounding.AwayFromZero);
            }
        }
    }
}
