using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.DBHelpers;
using GARTARO.Debtor.Main.DebtorFamily.DataSets;
using Newtonsoft.Json;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.Domain.PassportDocument;

namespace GARTARO.Debtor.Main.DebtorFamily.Data
{
    /// <summary>
    /// The debtor's relatives (spouses, children, other dependents, heirs) in table debtors_family.
    /// Passport, certificates, marriage contracts and earlier names are stored in their own columns.
    /// </summary>
    public class DebtorFamilyDAO
    {
        private const string TABLE = "debtors_family";
        private static readonly string[] COLUMNS =
        {
            "id", "debtor_id", "contact_id", "lastname", "firstname", "middlename", "sex", "inn", "snils", "post_index", "region",
            "region_id", "city", "a_address", "birth_date", "birth_place", "passport_serial", "passport_number", "passport_given_by",
            "passport_given_code", "passport_given_date", "certificates_json", "marriage_contracts_json", "previous_data_json",
            "relationship", "is_dependent", "is_heir", "living_wage_type", "no_pay_reason", "reach_age_notify",
            "request_foundation_type", "request_foundation_date"
        };

        private readonly IDbConnection _conn;

        public DebtorFamilyDAO(IDbConnection conn)
        {
            _conn = conn ?? throw new ArgumentNullException(nameof(conn));
        }

        public DebtorFamilyModel GetById(Guid id, IDbTransaction tr = null)
        {
            return Select("id = @id", tr, ("@id", id)).FirstOrDefault();
        }

        public IList<DebtorFamilyModel> GetDebtorFamilyMembersByDebtorId(Guid debtorId, IDbTransaction tr = null)
        {
            return Select("debtor_id = @debtor_id", tr, ("@debtor_id", debtorId));
        }

        public IList<DebtorFamilyModel> GetSpousesByDebtorId(Guid debtorId, IDbTransaction tr = null)
        {
            return GetSpousesFromList(GetDebtorFamilyMembersByDebtorId(debtorId, tr));
        }

        public IList<DebtorFamilyModel> GetDependentsByDebtorId(Guid debtorId, IDbTransaction tr = null)
        {
            return GetDependentsFromList(GetDebtorFamilyMembersByDebtorId(debtorId, tr));
        }

        public IList<DebtorFamilyModel> GetHeirsByDebtorId(Guid debtorId, IDbTransaction tr = null)
        {
            return GetDebtorFamilyMembersByDebtorId(debtorId, tr).Where(m => m.IsHeir).ToList();
        }

        public IList<DebtorFamilyModel> GetSpousesFromList(IEnumerable<DebtorFamilyModel> members)
        {
            return (members ?? Enumerable.Empty<DebtorFamilyModel>()).Where(m => m.Relationship == RelationshipType.Spouse).ToList();
        }

        public IList<DebtorFamilyModel> GetDependentsFromList(IEnumerable<DebtorFamilyModel> members)
        {
            return (members ?? Enumerable.Empty<DebtorFamilyModel>()).Where(m => m.IsDependentType()).ToList();
        }

        public void Update(Guid id, DebtorFamilyModel item, IDbTransaction tr = null)
        {
            using (var cmd = CreateCommand(tr))
            {
                cmd.CommandText = "UPDATE " + TABLE + " SET " + string.Join(", ", COLUMNS.Skip(1).Select(c => c + " = @" + c)) + " WHERE id = @id";
                AddValues(cmd, item, id);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>The debtor's relatives as rows, for export of a procedure.</summary>
        public DebtorFamilyDS GetDataSetByDebtorId(Guid debtorId, IDbTransaction tr = null)
        {
            var ds = new DebtorFamilyDS();
            using (var cmd = CreateCommand(tr))
            {
                cmd.CommandText = "SELECT " + string.Join(", ", COLUMNS) + " FROM " + TABLE + " WHERE debtor_id = @debtor_id";
                cmd.AddParameterWithValue("@debtor_id", DbType.Guid, debtorId);
                using (var reader = cmd.ExecuteReader())
                    ds.DebtorFamily.Load(reader, LoadOption.OverwriteChanges);
            }
            return ds;
        }

        /// <summary>Inserts the rows added to the data set (an imported procedure's relatives).</summary>
        public void AddFromDataSet(DebtorFamilyDS ds, IDbTransaction tr = null)
        {
            foreach (var row in ds.DebtorFamily.Where(r => r.RowState == DataRowState.Added))
            {
                using (var cmd = CreateCommand(tr))
                {
                    cmd.CommandText = "INSERT INTO " + TABLE + " (" + string.Join(", ", COLUMNS) + ") VALUES (" + string.Join(", ", COLUMNS.Select(c => "@" + c)) + ")";
                    foreach (var column in COLUMNS)
                    {
                        var dataColumn = ds.DebtorFamily.Columns[column];
                        cmd.AddParameterWithValue("@" + column, DbTypeOf(dataColumn.DataType), row[dataColumn]);
                    }
                    cmd.ExecuteNonQuery();
                }
            }
        }

        public static string SerializeCertificates(Dictionary<CertificateType, CertificateInfo> certificates)
        {
            return certificates == null ? null : JsonConvert.SerializeObject(certificates.ToDictionary(c => (byte)c.Key, c => c.Value));
        }

        private static Dictionary<CertificateType, CertificateInfo> DeserializeCertificates(string json)
        {
            var result = new Dictionary<CertificateType, CertificateInfo>();
            if (string.IsNullOrWhiteSpace(json))
                return result;
            foreach (var pair in JsonConvert.DeserializeObject<Dictionary<byte, CertificateInfo>>(json) ?? new Dictionary<byte, CertificateInfo>())
                if (Enum.IsDefined(typeof(CertificateType), pair.Key) && !result.ContainsKey((CertificateType)pair.Key))
                    result.Add((CertificateType)pair.Key, pair.Value);
            return result;
        }

        private List<DebtorFamilyModel> Select(string where, IDbTransaction tr, params (string Name, Guid Value)[] parameters)
        {
            var result = new List<DebtorFamilyModel>();
            using (var cmd = CreateCommand(tr))
            {
                cmd.CommandText = "SELECT " + string.Join(", ", COLUMNS) + " FROM " + TABLE + " WHERE " + where;
                foreach (var p in parameters)
                    cmd.AddParameterWithValue(p.Name, DbType.Guid, p.Value);
                using (var reader = cmd.ExecuteReader())
                    while (reader.Read())
                        result.Add(Read(reader));
            }
            return result;
        }

        private static DebtorFamilyModel Read(IDataReader r)
        {
            string Text(string c) => DBCommandsHelper.ReadOrDefault<string>(r, c, string.Empty);
            short? Code(string c) => r.IsDBNull(r.GetOrdinal(c)) ? (short?)null : Convert.ToInt16(r[c]);
            var item = new DebtorFamilyModel
            {
                Id = DBCommandsHelper.ReadOrDefault<Guid>(r, "id"),
                DebtorId = DBCommandsHelper.ReadOrDefault<Guid>(r, "debtor_id"),
                ContactId = DBCommandsHelper.ReadOrDefault<Guid?>(r, "contact_id"),
                Lastname = Text("lastname"),
                Firstname = Text("firstname"),
                Middlename = Text("middlename"),
                Sex = DBCommandsHelper.ReadOrDefault<bool>(r, "sex"),
                INN = Text("inn"),
                SNILS = Text("snils"),
                PostIndex = Text("post_index"),
                Region = Text("region"),
                RegionId = Code("region_id"),
                City = Text("city"),
                AAddress = Text("a_address"),
                Certificates = DeserializeCertificates(DBCommandsHelper.ReadOrDefault<string>(r, "certificates_json")),
                MarriageContracts = FromJson<List<MarriageContract>>(r, "marriage_contracts_json"),
                PreviousData = FromJson<List<PrevPersonData>>(r, "previous_data_json"),
                Relationship = (RelationshipType)(Code("relationship") ?? 0),
                IsDependent = DBCommandsHelper.ReadOrDefault<bool>(r, "is_dependent"),
                IsHeir = DBCommandsHelper.ReadOrDefault<bool>(r, "is_heir"),
                LivingWageType = (LivingWageTypes)(Code("living_wage_type") ?? 0),
                NoPayReason = Text("no_pay_reason"),
                ReachAgeNotify = (NotificationReachAge)(Code("reach_age_notify") ?? 0)
            };
            item.Passport.BirthDate = DBCommandsHelper.ReadOrDefault<DateTime?>(r, "birth_date");
            item.Passport.BirthPlace = Text("birth_place");
            item.Passport.Serial = Text("passport_serial");
            item.Passport.Number = Text("passport_number");
            item.Passport.GivenBy = Text("passport_given_by");
            item.Passport.GivenCode = Text("passport_given_code");
            item.Passport.GivenDate = DBCommandsHelper.ReadOrDefault<DateTime?>(r, "passport_given_date");
            var foundation = Code("request_foundation_type");
            item.RequestFoundation.FoundationType = foundation.HasValue ? (DocumentOnInproductionProcedure?)foundation.Value : null;
            item.RequestFoundation.FoundationDate = DBCommandsHelper.ReadOrDefault<DateTime?>(r, "request_foundation_date");
            return item;
        }

        private static T FromJson<T>(IDataReader r, string column) where T : new()
        {
            var json = DBCommandsHelper.ReadOrDefault<string>(r, column);
            return string.IsNullOrEmpty(json) ? new T() : JsonConvert.DeserializeObject<T>(json);
        }

        /// <summary>Values of every column but id, then the id (the last parameter of the UPDATE).</summary>
        private static void AddValues(IDbCommand cmd, DebtorFamilyModel item, Guid id)
        {
            // Spouses keep no living-wage type and no age notification.
            bool spouse = item.Relationship == RelationshipType.Spouse;
            var passport = item.Passport ?? new PassportInfo();
            cmd.AddParameterWithValue("@debtor_id", DbType.Guid, item.DebtorId);
            cmd.AddParameterWithValue("@contact_id", DbType.Guid, DBCommandsHelper.DbValue(item.ContactId));
            cmd.AddParameterWithValue("@lastname", DbType.String, DBCommandsHelper.DbValue(item.Lastname));
            cmd.AddParameterWithValue("@firstname", DbType.String, DBCommandsHelper.DbValue(item.Firstname));
            cmd.AddParameterWithValue("@middlename", DbType.String, DBCommandsHelper.DbValue(item.Middlename));
            cmd.AddParameterWithValue("@sex", DbType.Boolean, item.Sex);
            cmd.AddParameterWithValue("@inn", DbType.String, DBCommandsHelper.DbValue(item.INN));
            cmd.AddParameterWithValue("@snils", DbType.String, DBCommandsHelper.DbValue(item.SNILS));
            cmd.AddParameterWithValue("@post_index", DbType.String, DBCommandsHelper.DbValue(item.PostIndex));
            cmd.AddParameterWithValue("@region", DbType.String, DBCommandsHelper.DbValue(item.Region));
            cmd.AddParameterWithValue("@region_id", DbType.Int16, DBCommandsHelper.DbValue(item.RegionId));
            cmd.AddParameterWithValue("@city", DbType.String, DBCommandsHelper.DbValue(item.City));
            cmd.AddParameterWithValue("@a_address", DbType.String, DBCommandsHelper.DbValue(item.AAddress));
            cmd.AddParameterWithValue("@birth_date", DbType.DateTime, DBCommandsHelper.DbValue(passport.BirthDate));
            cmd.AddParameterWithValue("@birth_place", DbType.String, DBCommandsHelper.DbValue(passport.BirthPlace));
            cmd.AddParameterWithValue("@passport_serial", DbType.String, DBCommandsHelper.DbValue(passport.Serial));
            cmd.AddParameterWithValue("@passport_number", DbType.String, DBCommandsHelper.DbValue(passport.Number));
            cmd.AddParameterWithValue("@passport_given_by", DbType.String, DBCommandsHelper.DbValue(passport.GivenBy));
            cmd.AddParameterWithValue("@passport_given_code", DbType.String, DBCommandsHelper.DbValue(passport.GivenCode));
            cmd.AddParameterWithValue("@passport_given_date", DbType.DateTime, DBCommandsHelper.DbValue(passport.GivenDate));
            cmd.AddParameterWithValue("@certificates_json", DbType.String, DBCommandsHelper.DbValue(SerializeCertificates(item.Certificates)));
            cmd.AddParameterWithValue("@marriage_contracts_json", DbType.String, DBCommandsHelper.DbValue(item.MarriageContracts == null ? null : JsonConvert.SerializeObject(item.MarriageContracts)));
            cmd.AddParameterWithValue("@previous_data_json", DbType.String, DBCommandsHelper.DbValue(item.PreviousData == null ? null : JsonConvert.SerializeObject(item.PreviousData)));
            cmd.AddParameterWithValue("@relationship", DbType.Int16, (short)item.Relationship);
            cmd.AddParameterWithValue("@is_dependent", DbType.Boolean, item.IsDependent);
            cmd.AddParameterWithValue("@is_heir", DbType.Boolean, item.IsHeir);
            cmd.AddParameterWithValue("@living_wage_type", DbType.Int16, spouse ? (object)DBNull.Value : (short)item.LivingWageType);
            cmd.AddParameterWithValue("@no_pay_reason", DbType.String, DBCommandsHelper.DbValue(item.NoPayReason));
            cmd.AddParameterWithValue("@reach_age_notify", DbType.Int16, spouse ? (object)DBNull.Value : (short)item.ReachAgeNotify);
            var foundation = item.RequestFoundation?.FoundationType;
            cmd.AddParameterWithValue("@request_foundation_type", DbType.Int16, foundation.HasValue ? (object)(short)foundation.Value : DBNull.Value);
            cmd.AddParameterWithValue("@request_foundation_date", DbType.DateTime, DBCommandsHelper.DbValue(item.RequestFoundation?.FoundationDate));
            cmd.AddParameterWithValue("@id", DbType.Guid, id);
        }

        private static DbType DbTypeOf(Type type)
        {
            if (type == typeof(Guid)) return DbType.Guid;
            if (type == typeof(bool)) return DbType.Boolean;
            if (type == typeof(short)) return DbType.Int16;
            if (type == typeof(DateTime)) return DbType.DateTime;
            return DbType.String;
        }

        private IDbCommand CreateCommand(IDbTransaction tr)
        {
            var cmd = (tr?.Connection ?? _conn).CreateCommand();
            cmd.Transaction = tr;
            return cmd;
        }
    }
}
