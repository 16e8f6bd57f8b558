/*
 * Carries one procedure row for export: the procedure id, the debtor's name and INN, and the short
 * procedure type.
 */
using System;


namespace GARTARO.Data.CS.Documents.ExportExcel
{
    public class ProcedureInfoModel
    {
        public Guid ManProcId { get; set; }
        public string DebtorName { get; set; }
        public string DebtorINN { get; set; }
        public string ShortProcedureType { get; set; }
    }
}
