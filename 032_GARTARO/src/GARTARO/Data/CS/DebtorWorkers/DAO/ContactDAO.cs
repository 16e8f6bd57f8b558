/*
 * Contact records of one type are read and deleted in the Contact table. The constructor registers
 * the shared row reader and the delete builder and sets the error texts and the FROM target.
 * whereExpr filters every query on @type_id, which must come from extraParams; the bank DAO adds
 * it in its constructor.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GARTARO.Data.CS.DebtorWorkers.DAO
{
    public class ContactDAO<T> : BaseDAO<T> where T: Models.Contact, new()
    {
        public ContactDAO(IDbConnection dbConnection) : base(dbConnection)
        {
            joinExpr = "Contact As C";

            ReadMethods.Add(new Action<T,IDataReader>(ReadContactData));

            DeleteMethods.Add(new Action<Guid, IDbCommand>(DeleteContact));


            createError = "Ошибка при создании контрагента";
            updateError = "Ошибка при изменении контрагента";
            deleteError = "Ошибка при удалении контрагента";

            // The dictionary exists before any subclass constructor body runs, so subclasses can
            // add to it.
            extraParams = new Dictionary<string, object>();
        }

        public override T GetById(Guid contactId)
        {
            var extraParam = new Dictionary<string, object>();
            extraParam.Add("@contact_id", contactId);

            // With limit 1 on a non-Npgsql connection this yields "SELECT TOP 1 * FROM Contact As
            // C WHERE type_id=@type_id AND (C.contact_id = @contact_id)".
            return GetWhere("C.contact_id = @contact_id", extraParam, 1).FirstOrDefault();
        }

        protected override string joinExpr { get; set; }

        protected override Dictionary<string, object> extraParams { get; set; }

        protected override string createError { get; set; }
        protected override string deleteError { get; set; }
        protected override string updateError { get; set; }


        protected override string whereExpr(string sqlCondition, int? limit)
        {
            string query;
            if (limit.HasValue)
            {
                // PostgreSQL takes a trailing LIMIT, and the other branch uses the TOP syntax.
                if (Common.IsNpgsqlConnection(_conn))
                {
                    query = $@"SELECT * FROM {joinExpr} WHERE type_id=@type_id AND ({sqlCondition}) LIMIT {limit}";
                }
                else
                {
                    query = $@"SELECT TOP {limit} * FROM {joinExpr} WHERE type_id=@type_id AND ({sqlCondition})";
                }
            }
            else
            {
                query = $@"SELECT * FROM {joinExpr} WHERE type_id=@type_id AND ({sqlCondition})";
            }

            // A null condition interpolates as empty text and leaves "AND ()", so it is removed.
            // GetAll then produces "SELECT * FROM Contact As C WHERE type_id=@type_id".
            if (sqlCondition == null)
            {
                query = query.Replace(" AND ()", string.Empty);
            }

            return query;
        }
        #region Methods

        protected void DeleteContact(Guid contact_id, IDbCommand cmd)
        {
            var query = "DELETE FROM Contact WHERE contact_id=@contact_id";

            cmd.CommandText = query;
            cmd.Parameters.Add(CreateParameter(cmd, "@contact_id", DbType.Guid, contact_id));
        }

        protected void ReadContactData(T contact, IDataReader reader)
        {
            try
            {
                //Common
                var obj = GetByColumn("contact_id", reader);
                // GetByColumn returns null for a missing column, so the alias-qualified name is
                // tried as a fallback.
                if (obj == null)
                {
                    obj = GetByColumn("C.contact_id", reader);
                }

                // If both lookups give null, this cast throws. The catch below then leaves the
                // remaining fields at their defaults, and the row is still returned.
                contact.ContactId = (Guid)obj;
                obj = GetByColumn("type_id", reader);
                // Calling ToString before Guid.Parse accepts the column whether the provider
                // returns it as a Guid or as text.
                contact.Type = Models.ContactTypeConverter.GetContactType(Guid.Parse(obj.ToString()));
                contact.Description = GetByColumn("description", reader) as string;
            }
            catch
            {

            }
        }

        #endregion
    }
}
