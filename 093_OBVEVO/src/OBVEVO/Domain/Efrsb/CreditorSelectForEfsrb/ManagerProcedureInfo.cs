using System.Collections.Generic;
using System.Data;

// ReSharper disable once CheckNamespace
namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// Информация по РКУ
    /// </summary>
    public class ManagerProcedureInfo
    {
        /// <summary>
        /// ID карточки РКУ
        /// </summary>
        private System.Guid _manProcId;

        /// <summary>
        /// Должник
        /// </summary>
        private string _debtorName;

        /// <summary>
        /// Краткое наименование процедуры
        /// </summary>
        private string _procShortName;

        /// <summary>
        /// ID карточки РКУ
        /// </summary>
        public System.Guid ManProcId
        {
            get => _manProcId; 
            set => _manProcId = value;
        }

        /// <summary>
        /// Должник
        /// </summary>
        public string DebtorName
        {
            get => _debtorName; 
            set => _debtorName = value;
        }

        /// <summary>
        /// Краткое наименование процедуры
        /// </summary>
        public string ProcedureShortName
        {
            get => _procShortName; 
            set => _procShortName = value;
        }

        /// <summary>
        /// Наимнование сведений РКУ
        /// </summary>
        public string DisplayName => DebtorName + ", " + ProcedureShortName;

        /// <summary>
        /// Получить коллекцию сведения о РКУ и должниках
        /// </summary>
        /// <param name="reader">Ридер данных</param>
        /// <returns></returns>
        public static List<ManagerProcedureInfo> GetItems(IDataReader reader)
        {
            // Reads the reader to its end. An empty result gives an empty list rather than null.
            var items = new List<ManagerProcedureInfo>();
            while (reader.Read())
            {
                items.Add(Parsetem(reader));
            }
            return items;
        }

        /// <summary>
        /// Получить сведения о РКУ и должниках
        /// </summary>
        /// <param name="reader">Ридер данных</param>
        /// <returns></returns>
        public static ManagerProcedureInfo Parsetem(IDataReader reader)
        {
            // Columns are matched by name, and NULL or unknown columns are skipped. A missing
            // debtor or procedure name leaves that part of DisplayName empty, giving just ", "
            // around whatever is present.
            var item = new ManagerProcedureInfo();

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (!reader.IsDBNull(i))
                {
                    switch (reader.GetName(i))
                    {
                        // This value stays Guid.Empty when the column is absent or NULL.
                        case "mp_manproc_id":
                            item.ManProcId = reader.GetGuid(i);
                            break;
                        case "d_name":
                            // DisplayName joins this value with the procedure short name.
                            item.DebtorName = reader.GetString(i);
                            break;
                        case "pl_shortname":
                            item.ProcedureShortName = reader.GetString(i);
                            break;
                    }
                }
            }
            return item;
        }
    }
}
