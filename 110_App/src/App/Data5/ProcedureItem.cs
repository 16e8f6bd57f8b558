/*
 * Describes one procedure as a selectable row exchanged as JSON with the selection page, with JSON
 * names fixed by the JsonProperty attributes. The parameterless constructor serves
 * deserialization. The two other constructors build an item from a procedure row and a debtor row,
 * and one of them also takes a manager row. Both derive the debtor names from the same ownership
 * check: either three debtor-row fields are formatted as a full name and as initials, or a single
 * name field is used as is and with abbreviations expanded.
 */
using System;
using Newtonsoft.Json;
using AmaCore;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace App.Data5
{
    /// <summary>
    /// процедура в списке для выбора
    /// </summary>
    public class ProcedureItem
    {
        /// <summary>
        /// признак выбора в таблице
        /// </summary>
        [JsonProperty("selected")]
        public bool Selected { get; set; }

        /// <summary>
        /// ид процедуры управляющего
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid ProcedureId { get; set; }

        /// <summary>
        /// полное имя должника
        /// </summary>
        [JsonProperty("debtorName")]
        public string DebtorName { get; set; }

        /// <summary>
        /// короткое имя должника
        /// </summary>
        [JsonProperty("shortDebtorName")]
        public string ShortDebtorName { get; set; }

        /// <summary>
        /// ид управляющего
        /// </summary>
        [JsonProperty("managerId")]
        public Guid ManagerId { get; set; }

        /// <summary>
        /// полное имя управляющего
        /// </summary>
        [JsonProperty("managerName")]
        public string ManagerName { get; set; }
        /// <summary>
        /// короткое имя управляющего
        /// </summary>

        [JsonProperty("shortManagerName")]
        public string ShortManagerName { get; set; }
        /// <summary>
        /// инн должника
        /// </summary>
        [JsonProperty("debtorINN")]
        public string DebtorInn { get; set; }

        /// <summary>
        /// тип процедуры
        /// </summary>
        [JsonProperty("shortProcedureType")]
        public string ShortProcedureType { get; set; }

        /// <summary>
        /// Конструктор
        /// </summary>
        [JsonConstructor]
        public ProcedureItem()
        {
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        public ProcedureItem(ManagerProcedureDataSet.ManagerProcedureRow passport, DebtorTable.DebtorRow bancruptData, ManagerDataSet.ManagerRow managerData)
        {
            // The same check decides both debtor name fields below, so the full and short names
            // always come from the same source.
            var isIp = RecordHelper.IsJointOwnershipInDb(passport.a);
            // Looked up here but only used at the end, where it is turned into ShortProcedureType.
            var procedureType = RecordHelper.FindAssetType(passport.a, null);
            // Items start unselected; ReportDataSource.BuildRows exports only the items whose
            // Selected flag has been set to true.
            Selected = false;
            ProcedureId = passport.IdentifierValue4;
            DebtorName = isIp
                    ? TextUtils.FormatPersonName(bancruptData.w, bancruptData.X, bancruptData.x)
                    : bancruptData.B;
            ShortDebtorName = isIp
                ? TextUtils.FormatNameInitials(bancruptData.w, bancruptData.X, bancruptData.x)
                : TextUtils.ExpandAbbreviations(bancruptData.B);
            // When bancruptData.ar() returns true, the INN is taken from StringTable instead of
            // the row's C field.
            DebtorInn = (bancruptData.ar()) ? StringTable.ao() : bancruptData.C;
            // The manager's full name and initials are built from the same three columns, passed
            // in the same order.
            ManagerId = managerData.Column01;
            ManagerName = TextUtils.FormatPersonName(managerData.Column02, managerData.Column04, managerData.Column03);
            ShortManagerName = TextUtils.FormatNameInitials(managerData.Column02, managerData.Column04, managerData.Column03);
            ShortProcedureType = RecordHelper.GetOwnershipCode(procedureType);
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        public ProcedureItem(ManagerProcedureDataSet.ManagerProcedureRow passport, DebtorTable.DebtorRow bancruptData)
        {
            // Sets the same debtor and procedure fields as the three-argument constructor but not
            // ManagerId, ManagerName or ShortManagerName, so ManagerId stays Guid.Empty and both
            // names stay null.
            var isIp = RecordHelper.IsJointOwnershipInDb(passport.a);
            var procedureType = RecordHelper.FindAssetType(passport.a, null);
            Selected = false;
            ProcedureId = passport.IdentifierValue4;
            DebtorName = isIp
                ? TextUtils.FormatPersonName(bancruptData.w, bancruptData.X, bancruptData.x)
                : bancruptData.B;
            ShortDebtorName = isIp
                ? TextUtils.FormatNameInitials(bancruptData.w, bancruptData.X, bancruptData.x)
                : TextUtils.ExpandAbbreviations(bancruptData.B);
            DebtorInn = (bancruptData.ar()) ? StringTable.ao() : bancruptData.C;
            ShortProcedureType = RecordHelper.GetOwnershipCode(procedureType);
        }
    }
}
