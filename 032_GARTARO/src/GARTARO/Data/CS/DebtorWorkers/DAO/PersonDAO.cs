/*
 * Maps Person objects to rows of the Contact table on top of the ContactDAO machinery. The
 * constructor appends one reader, one inserter and one updater to the inherited hook lists, and
 * puts an @type_id value for the person contact type into extraParams. ReadPersonData rebuilds the
 * person from the reader's columns: passport, two addresses, communication details and one of two
 * bank-detail shapes. InsertPerson writes an INSERT only for a person without an id and otherwise
 * delegates to UpdatePerson. Both statements take their values from AddPersonParams, which may
 * assign a new ContactId to the object it is given.
 */
using GARTARO.Data.CS.DebtorWorkers.Models;
using System;
using System.Data;
using System.Linq;


namespace GARTARO.Data.CS.DebtorWorkers.DAO
{
    /// <summary>
    /// T must derive from Person and have a parameterless constructor; WorkerDAO narrows it further
    /// to Worker.
    /// </summary>
    public class PersonDAO<T> : ContactDAO<T> where T : Person, new()
    {
        public PersonDAO(IDbConnection dbConnection): base(dbConnection)
        {

            this.extraParams.Add("@type_id", ContactTypeConverter.GetTypeId(ContactType.Person));

            // These hooks are appended after the base constructor has run. A subclass such as
            // WorkerDAO appends its own hooks later, so in each list the person hook comes before
            // the worker hook.
            this.ReadMethods.Add(new Action<T, IDataReader>(ReadPersonData));
            this.InsertMethods.Add(new Action<T, IDbCommand>(InsertPerson));
            this.UpdateMethods.Add(new Action<T, IDbCommand>(UpdatePerson));
        }

        #region MethodReaders
        protected void ReadPersonData(T person, IDataReader reader)
        {
            // If any cast or parse throws, the rest of this method is skipped and the exception
            // reaches the caller. Fields already assigned keep their values.
            try
            {
                person.INN = GetByColumn("inn", reader) as string;
                // sex and bank_is_structured are cast directly to bool, so a null value in either
                // throws and ends the read. The string columns use "as string" instead, which
                // yields null for a missing or non-string value.
                person.Sex = (bool)GetByColumn("sex", reader);
                person.FirstName = GetByColumn("firstname", reader) as string;
                person.MiddleName = GetByColumn("middlename", reader) as string;
                person.LastName = GetByColumn("lastname", reader) as string;

                object passport_id = GetByColumn("passport_id", reader);
                Passport passport = new Passport();
                // Parsing through ToString accepts the value whether the provider returns a Guid
                // or its text form. A null passport_id gets the same fixed id as GetEmptyWorker in
                // WorkerBO, so every person read here has a PassportId.
                if (passport_id != null) { passport.PassportId = Guid.Parse(passport_id.ToString()); }
                else { passport.PassportId = Guid.Parse("0000012C-0000-0000-0000-000000000000"); }

                passport.Series = GetByColumn("passport_series", reader) as string;
                passport.Number = GetByColumn("passport_number", reader) as string;
                passport.Given = GetByColumn("passport_given", reader) as string;

                person.Passport = passport;

                // Columns post_index, region1, city and a_address hold the current address; the
                // columns suffixed 2 hold the postal one. Neither RegionId is read here, although
                // AddPersonParams writes both as id_region and id_region_postal.
                person.CurrentAddress = new Address()
                {
                    PostIndex = GetByColumn("post_index", reader) as string,
                    Region = GetByColumn("region1", reader) as string,
                    City = GetByColumn("city", reader) as string,
                    Street = GetByColumn("a_address", reader) as string
                };

                person.PostAddress = new Address()
                {
                    PostIndex = GetByColumn("post_index2", reader) as string,
                    Region = GetByColumn("region2", reader) as string,
                    City = GetByColumn("city2", reader) as string,
                    Street = GetByColumn("a_address2", reader) as string
                };

                person.Communication = new Communication()
                {
                    AreaCode = GetByColumn("phone_code", reader) as string,
                    Phone = GetByColumn("phone", reader) as string,
                    CellPhone = GetByColumn("celphone", reader) as string,
                    Fax = GetByColumn("fax", reader) as string,
                    Email = GetByColumn("email", reader) as string
                };

                // The flag picks the subtype. True reads the six structured columns, false reads
                // only bank_requisites, and the other set is ignored. This matches
                // AddPersonParams, which writes empty strings to whichever set is unused.
                person.BankDetails = ((bool)GetByColumn("bank_is_structured", reader)) ? 
                    (BankDetails)new StructedBankDetails()
                    {
                        Name = GetByColumn("bank_name", reader) as string,
                        BIK = GetByColumn("bank_bik", reader) as string,
                        CorrespondentAccount = GetByColumn("bank_korrschet", reader) as string,
                        CurrentAccount = GetByColumn("bank_schet", reader) as string,
                        BranchName = GetByColumn("bank_branch_name", reader) as string,
                        PersonalAccount = GetByColumn("bank_licschet", reader) as string
                    } 
                    :
                    (BankDetails)new NonStructedBankDetails()
                    {
                        Requisites = GetByColumn("bank_requisites", reader) as string
                    };
            }
            catch
            {
                throw;
            }
        }
        #endregion

        #region MethodInserters
        protected void InsertPerson(T person, IDbCommand cmd)
        {
            // The empty-id test must run before AddPersonParams, because that call replaces an
            // empty id; afterwards the person would no longer look new.
            if (person.ContactId == Guid.Empty)
            {
                var sb = new System.Text.StringBuilder();
                sb.Append("INSERT INTO Contact ( ");

                sb.Append("contact_id, type_id, firstname, lastname, ");
                sb.Append("middlename, sex, post_index, region1, ");
                sb.Append("city, a_address, phone_code, phone, ");
                sb.Append("celphone, email, fax, inn, ");
                sb.Append("bank_name, bank_bik, bank_korrschet, bank_schet, ");
                sb.Append("bank_branch_name, bank_licschet, bank_is_structured, bank_requisites, ");
                sb.Append("post_index2, region2, city2, a_address2, ");
                sb.Append("passport_id, passport_series, passport_number, passport_given, ");
                // description and the two region ids are written here but are not read back by
                // ReadPersonData.
                sb.Append("description, id_region, id_region_postal) ");
                
                sb.Append("VALUES ( ");
                
                sb.Append("@contact_id, @type_id, @firstname, @lastname, ");
                sb.Append("@middlename, @sex, @post_index, @region1, ");
                sb.Append("@city, @a_address, @phone_code, @phone, ");
                sb.Append("@celphone, @email, @fax, @inn, ");
                sb.Append("@bank_name, @bank_bik, @bank_korrschet, @bank_schet, ");
                sb.Append("@bank_branch_name, @bank_licschet, @bank_is_structured, @bank_requisites, ");
                sb.Append("@post_index2, @region2, @city2, @a_address2, ");
                sb.Append("@passport_id, @passport_series, @passport_number, @passport_given, ");
                // Every placeholder must match a parameter name added by AddPersonParams. It also
                // adds @old_contact_id, which this INSERT does not reference.
                sb.Append("@description, @id_region, @id_region_postal)");

                cmd.CommandText = sb.ToString();
                AddPersonParams(person, cmd);
            }
            else
            {
                // A person that already has an id goes through UPDATE, so calling the insert hook
                // on a stored contact rewrites its row instead of adding a second one.
                UpdatePerson(person, cmd);
            }
        }

        /// <summary>
        /// Binds every value used by both the INSERT and the UPDATE. BankDetails, CurrentAddress,
        /// PostAddress, Communication and Passport are dereferenced without checks, so all must be
        /// non-null.
        /// </summary>
        private void AddPersonParams(T person, IDbCommand cmd)
        {
            string requisites = string.Empty;
            string bankName = string.Empty;
            string bik = string.Empty;
            string korrschet = string.Empty;
            string schet = string.Empty;
            string branchName = string.Empty;
            string licschet = string.Empty;
            // Only the bank set that matches the subtype is filled; the other stays string.Empty.
            // For example, structured details leave requisites as "".
            if (person.BankDetails is StructedBankDetails)
            {
                StructedBankDetails bankDetails = (person.BankDetails as StructedBankDetails);
                bankName = bankDetails.Name;
                bik = bankDetails.BIK;
                korrschet = bankDetails.CorrespondentAccount;
                schet = bankDetails.CurrentAccount;
                branchName = bankDetails.BranchName;
                licschet = bankDetails.PersonalAccount;
            }
            else if(person.BankDetails is NonStructedBankDetails)
            {
                requisites = (person.BankDetails as NonStructedBankDetails).Requisites;
            }

            // The id is captured before any reassignment, so @old_contact_id names the row as it
            // was before the call: an existing id X gives WHERE contact_id = X.
            Guid oldContactId = person.ContactId;

            // A new GUID is written back into the person, so later readers of person.ContactId,
            // such as AddWorkerParams in WorkerDAO, get it. @contact_id exists only in this case,
            // which is exactly when UpdatePerson adds contact_id=@contact_id.
            if (person.ContactId == Guid.Empty)
            {
                person.ContactId = Guid.NewGuid();
                cmd.Parameters.Add(CreateParameter(cmd, "@contact_id", DbType.Guid, person.ContactId));
            }
            var l = new[] {
                                   CreateParameter(cmd, "@type_id", DbType.Guid, ContactTypeConverter.GetTypeId(person.Type)),
                                   CreateParameter(cmd, "@firstname", DbType.String, NullToEmpty(person.FirstName)),
                                   CreateParameter(cmd, "@lastname", DbType.String, NullToEmpty(person.LastName)),
                                   CreateParameter(cmd, "@middlename", DbType.String, NullToEmpty(person.MiddleName)),
                                   CreateParameter(cmd, "@sex", DbType.Boolean, person.Sex),
                                   CreateParameter(cmd, "@post_index", DbType.String, NullToEmpty(person.CurrentAddress.PostIndex)),
                                   CreateParameter(cmd, "@region1", DbType.String, NullToEmpty(person.CurrentAddress.Region)),
                                   CreateParameter(cmd, "@city", DbType.String, NullToEmpty(person.CurrentAddress.City)),
                                   CreateParameter(cmd, "@a_address", DbType.String, NullToEmpty(person.CurrentAddress.Street)),
                                   CreateParameter(cmd, "@phone_code", DbType.String, NullToEmpty(person.Communication.AreaCode)),
                                   CreateParameter(cmd, "@phone", DbType.String, NullToEmpty(person.Communication.Phone)),
                                   CreateParameter(cmd, "@celphone", DbType.String, NullToEmpty(person.Communication.CellPhone)),
                                   CreateParameter(cmd, "@email", DbType.String, NullToEmpty(person.Communication.Email)),
                                   CreateParameter(cmd, "@fax", DbType.String, NullToEmpty(person.Communication.Fax)),
                                   CreateParameter(cmd, "@inn", DbType.String, NullToEmpty(person.INN)),
                                   CreateParameter(cmd, "@bank_name", DbType.String, NullToEmpty(bankName)),
                                   CreateParameter(cmd, "@bank_bik", DbType.String, NullToEmpty(bik)),
                                   CreateParameter(cmd, "@bank_korrschet", DbType.String, NullToEmpty(korrschet)),
                                   CreateParameter(cmd, "@bank_schet", DbType.String, NullToEmpty(schet)),
                                   CreateParameter(cmd, "@bank_branch_name", DbType.String, NullToEmpty(branchName)),
                                   CreateParameter(cmd, "@bank_licschet", DbType.String, NullToEmpty(licschet)),
                                   CreateParameter(cmd, "@bank_is_structured", DbType.Boolean, person.BankDetails.IsStructed),
                                   CreateParameter(cmd, "@bank_requisites", DbType.String, NullToEmpty(requisites)),
                                   CreateParameter(cmd, "@post_index2", DbType.String, NullToEmpty(person.PostAddress.PostIndex)),
                                   CreateParameter(cmd, "@region2", DbType.String, NullToEmpty(person.PostAddress.Region)),
                                   CreateParameter(cmd, "@city2", DbType.String, NullToEmpty(person.PostAddress.City)),
                                   CreateParameter(cmd, "@a_address2", DbType.String, NullToEmpty(person.PostAddress.Street)),
                                   CreateParameter(cmd, "@passport_id", DbType.Guid, person.Passport.PassportId),
                                   CreateParameter(cmd, "@passport_series", DbType.String, NullToEmpty(person.Passport.Series)),
                                   CreateParameter(cmd, "@passport_number", DbType.String, NullToEmpty(person.Passport.Number)),
                                   CreateParameter(cmd, "@passport_given", DbType.String, NullToEmpty(person.Passport.Given)),
                                   CreateParameter(cmd, "@description", DbType.String, NullToEmpty(person.Description)),
                                   CreateParameter(cmd, "@id_region", DbType.Int32, IntOrNull(person.CurrentAddress.RegionId)),
                                   CreateParameter(cmd, "@id_region_postal", DbType.Int32, IntOrNull(person.PostAddress.RegionId)),
                                   CreateParameter(cmd, "@old_contact_id", DbType.Guid, oldContactId),
                               };
            l.ToList().ForEach(t => cmd.Parameters.Add(t));

        }
        #endregion

        #region MethodUpdates
        /// <summary>
        /// Rewrites every mapped Contact column of the row identified by the id the person had
        /// before the call.
        /// </summary>
        protected void UpdatePerson(T person, IDbCommand cmd)
        {
            var sb = new System.Text.StringBuilder();
            sb.Append("UPDATE Contact SET");
            // The contact_id assignment appears only for an empty id. In that case AddPersonParams
            // generates the id and binds @contact_id, so the placeholder and the parameter always
            // come together, and @old_contact_id is then Guid.Empty.
            if (person.ContactId == Guid.Empty)
            {
                sb.Append(" contact_id=@contact_id,");
            }
            sb.Append(" type_id = @type_id, firstname = @firstname, lastname = @lastname, middlename = @middlename,");
            sb.Append(" sex = @sex, post_index = @post_index, region1 = @region1, city = @city,");
            sb.Append(" a_address = @a_address, phone_code = @phone_code, phone = @phone, celphone = @celphone,");
            sb.Append(" email = @email, fax = @fax, inn = @inn, bank_name = @bank_name,");
            sb.Append(" bank_bik = @bank_bik, bank_korrschet = @bank_korrschet, bank_schet = @bank_schet, bank_branch_name = @bank_branch_name,");
            sb.Append(" bank_licschet = @bank_licschet, bank_is_structured = @bank_is_structured, bank_requisites = @bank_requisites, post_index2 = @post_index2,");
            sb.Append(" region2 = @region2, city2 = @city2, a_address2 = @a_address2, passport_id = @passport_id,");
            sb.Append(" passport_series = @passport_series, passport_number = @passport_number, passport_given = @passport_given, description = @description,");
            sb.Append(" id_region = @id_region, id_region_postal = @id_region_postal");
            // When reached from InsertPerson the id is non-empty, so the key stays unchanged and
            // the WHERE matches the existing row.
            sb.Append(" WHERE contact_id = @old_contact_id");
            cmd.CommandText = sb.ToString();
            AddPersonParams(person, cmd);
        }
        #endregion
    }
}
