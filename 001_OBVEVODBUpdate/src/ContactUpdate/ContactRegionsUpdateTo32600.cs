using System;
using System.Data;
using log4net;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.ContactUpdate
{
    /// <summary>
    /// Update step to 3.260 of the contacts: the region codes id_region (legal address) and
    /// id_region_postal (postal address) are filled from the region names region1 and region2,
    /// where a code is not set and the name is a subject of the federation. Other contacts keep
    /// their values.
    /// </summary>
    public class ContactRegionsUpdateTo32600
    {
        private readonly ILog log = LogManager.GetLogger(typeof(ContactRegionsUpdateTo32600));

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update contact regions {0}", "3.250 -- 3.260");
            try
            {
                DataTable contacts = StepCommands.Select(connection, updateTrans,
                    "SELECT contact_id, region1, region2, id_region, id_region_postal FROM Contact WHERE id_region IS NULL OR id_region_postal IS NULL");
                foreach (DataRow contact in contacts.Rows)
                {
                    object legal = Code(contact, "region1", "id_region");
                    object postal = Code(contact, "region2", "id_region_postal");
                    if (legal == contact["id_region"] && postal == contact["id_region_postal"])
                        continue;
                    StepCommands.Execute(connection, updateTrans,
                        "UPDATE Contact SET id_region = @id_region, id_region_postal = @id_region_postal WHERE contact_id = @contact_id",
                        "@id_region", legal, "@id_region_postal", postal, "@contact_id", contact["contact_id"]);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при заполнении регионов контрагентов", ex);
            }
        }

        /// <summary>The code already set, else the code of the region name, else DBNull.</summary>
        private static object Code(DataRow contact, string nameColumn, string codeColumn)
        {
            if (!contact.IsNull(codeColumn) || contact.IsNull(nameColumn))
                return contact[codeColumn];
            string code = RegionAddressHelper.CodeByRegion(contact[nameColumn].ToString());
            return code == string.Empty ? contact[codeColumn] : (object)int.Parse(code);
        }
    }
}
