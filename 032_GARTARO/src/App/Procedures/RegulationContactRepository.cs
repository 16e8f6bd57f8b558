using GARTARO.Data.CS.RegulationContacts.Model;
using Interop.Mimelio.RegulationContact.Model;
using OBVEVO.Common;
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using System.Data;

namespace App.Procedures
{
    /// <summary>
    /// The debtor's supervisory-authority contacts (table RegulationContact, one per debtor and contact
    /// type) and the manager as the contact service knows him (RegulationContactsBO).
    /// </summary>
    internal class RegulationContactRepository
    {
        private readonly IDbConnection connection;

        public RegulationContactRepository(IDbConnection conn)
        {
            connection = conn;
        }

        /// <summary>
        /// The manager's INN, id and "Last F. M."; null when no manager has the id.
        /// </summary>
        public Manager GetManager(Guid managerId)
        {
            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = "SELECT inn, firstname, middlename, lastname FROM Manager WHERE manager_id = @manager_id";
                command.AddWithValue("@manager_id", managerId);
                using (IDataReader reader = command.ExecuteReader())
                {
                    if (!reader.Read())
                    {
                        return null;
                    }
                    return new Manager
                    {
                        Inn = reader["inn"] as string,
                        ManagerId = managerId.ToString(),
                        ShortName = StringUtils.ShortName(reader["firstname"] as string, reader["middlename"] as string, reader["lastname"] as string)
                    };
                }
            }
        }

        public List<RegulationContactModel> GetDebtorContact(Guid debtorId, string contactType)
        {
            var result = new List<RegulationContactModel>();
            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = "SELECT contact_id, short_name, address, region_code, uid, send_allowed, inn FROM RegulationContact " +
                                      "WHERE debtor_id = @debtor_id AND contact_type = @contact_type";
                command.AddWithValue("@debtor_id", debtorId);
                command.AddWithValue("@contact_type", contactType);
                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        result.Add(new RegulationContactModel
                        {
                            DebtorID = debtorId,
                            ContactType = contactType,
                            ContactID = reader["contact_id"] as Guid? ?? Guid.Empty,
                            ShortName = reader["short_name"] as string,
                            Address = reader["address"] as string,
                            RegionCode = reader["region_code"] as int? ?? 0,
                            UID = reader["uid"] as string,
                            SendAllowed = reader["send_allowed"] as bool? ?? false,
                            INN = reader["inn"] as string
                        });
                    }
                }
            }
            return result;
        }

        public void AddRegulationContact(RegulationContactModel contact)
        {
            Execute("INSERT INTO RegulationContact (regulation_contact_id, debtor_id, contact_type, contact_id, short_name, address, region_code, uid, send_allowed, inn) " +
                    "VALUES (@regulation_contact_id, @debtor_id, @contact_type, @contact_id, @short_name, @address, @region_code, @uid, @send_allowed, @inn)",
                    contact, Guid.NewGuid());
        }

        /// <summary>
        /// Rewrites the debtor's contact of the model's type.
        /// </summary>
        public void UpdateContact(RegulationContactModel contact)
        {
            Execute("UPDATE RegulationContact SET contact_id = @contact_id, short_name = @short_name, address = @address, region_code = @region_code, " +
                    "uid = @uid, send_allowed = @send_allowed, inn = @inn WHERE debtor_id = @debtor_id AND contact_type = @contact_type",
                    contact, null);
        }

        private void Execute(string sql, RegulationContactModel contact, Guid? id)
        {
            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = sql;
                if (id.HasValue)
                {
                    command.AddWithValue("@regulation_contact_id", id.Value);
                }
                command.AddWithValue("@debtor_id", contact.DebtorID);
                command.AddWithValue("@contact_type", contact.ContactType);
                command.AddWithValue("@contact_id", contact.ContactID == Guid.Empty ? (Guid?)null : contact.ContactID);
                command.AddWithValue("@short_name", contact.ShortName);
                command.AddWithValue("@address", contact.Address);
                command.AddWithValue("@region_code", contact.RegionCode);
                command.AddWithValue("@uid", contact.UID);
                command.AddWithValue("@send_allowed", contact.SendAllowed);
                command.AddWithValue("@inn", contact.INN);
                command.ExecuteNonQuery();
            }
        }
    }
}
