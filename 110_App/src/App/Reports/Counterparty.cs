/*
 * Builds one report row from an IDataReader record. The reader constructor walks every column by
 * name and stores plain values straight into fields through the setter methods. Name parts, bank
 * details and two sets of address parts are collected in locals along the way. Only after the loop
 * are these combined into firstName, kpp, okpo and ogrn, because the choice for firstName depends
 * on isActive, whose column may sit at any position. Each accessor reads or writes the field in
 * its own body: for example, LastName() returns id, while LastName(string) sets lastName.
 */
namespace App.Reports
{
    using AmaCore;
    using App.Data5;
    using App.Resources;
    using OBVEVO.Domain.Address;
    using OBVEVO.Domain.Bank;
    using System;
    using System.Data;

    /// <summary>
    /// Values are held in private fields behind get/set-style methods. The parameterless
    /// constructor leaves strings null, id as Guid.Empty, dates at DateTime.MinValue and isActive
    /// false.
    /// </summary>
    public class Counterparty : IRowData
    {
        private Guid id;
        private string firstName;
        private bool isActive;
        private string lastName;
        private DateTime date;
        private string title;
        private string phone;
        private DateTime createdOn;
        private string email;
        private string fax;
        private DateTime updatedOn;
        /// <summary>
        /// No column is read into kpp, okpo or ogrn. The reader constructor fills them at the end
        /// with bank details text and the two joined addresses.
        /// </summary>
        private string inn;
        private string kpp;
        private string okpo;
        private string ogrn;
        private string legalAddress;
        private string postalAddress;
        private string actualAddress;

        /// <summary>
        /// Returns id. The LastName(string) overload below writes lastName instead.
        /// </summary>
        public Guid LastName()
        {
            return this.id;
        }

        public void set_Id(Guid aa)
        {
            this.id = aa;
        }

        /// <summary>
        /// Returns firstName, which holds the composed name built at the end of the reader
        /// constructor. Title(string) writes title instead.
        /// </summary>
        public string Title()
        {
            return this.firstName;
        }

        public void FirstName(string aa)
        {
            this.firstName = aa;
        }

        /// <summary>
        /// Returns isActive. The reader constructor reads it back after the loop to choose how
        /// firstName is built.
        /// </summary>
        public bool get_IsDefault()
        {
            return this.isActive;
        }

        public void IsActive(bool aa)
        {
            this.isActive = aa;
        }

        /// <summary>
        /// Returns lastName, which holds the decimal text of the CodeColumn integer.
        /// </summary>
        public string get_Code()
        {
            return this.lastName;
        }

        public void LastName(string aa)
        {
            this.lastName = aa;
        }

        /// <summary>
        /// Returns date, while the IsActive(bool) overload sets isActive.
        /// </summary>
        public DateTime IsActive()
        {
            return this.date;
        }

        public void set_Date(DateTime aa)
        {
            this.date = aa;
        }

        /// <summary>
        /// Returns title, which Title(string) sets.
        /// </summary>
        public string Owner()
        {
            return this.title;
        }

        public void Title(string aa)
        {
            this.title = aa;
        }

        /// <summary>
        /// Returns phone, which set_Phone sets.
        /// </summary>
        public string Notes()
        {
            return this.phone;
        }

        public void set_Phone(string aa)
        {
            this.phone = aa;
        }

        public DateTime get_CreatedOn()
        {
            return this.createdOn;
        }

        public void set_CreatedOn(DateTime aa)
        {
            this.createdOn = aa;
        }

        public string get_Email()
        {
            return this.email;
        }

        public void set_Email(string aa)
        {
            this.email = aa;
        }

        public string get_Fax()
        {
            return this.fax;
        }

        public void set_Fax(string aa)
        {
            this.fax = aa;
        }

        public DateTime get_UpdatedOn()
        {
            return this.updatedOn;
        }

        public void set_UpdatedOn(DateTime aa)
        {
            this.updatedOn = aa;
        }

        public string get_Inn()
        {
            return this.inn;
        }

        public void set_Inn(string aa)
        {
            this.inn = aa;
        }

        public string get_Kpp()
        {
            return this.kpp;
        }

        public void set_Kpp(string aa)
        {
            this.kpp = aa;
        }

        public string get_Okpo()
        {
            return this.okpo;
        }

        public void set_Okpo(string aa)
        {
            this.okpo = aa;
        }

        public string get_Ogrn()
        {
            return this.ogrn;
        }

        public void set_Ogrn(string aa)
        {
            this.ogrn = aa;
        }

        public string get_LegalAddress()
        {
            return this.legalAddress;
        }

        public void set_LegalAddress(string aa)
        {
            this.legalAddress = aa;
        }

        public string get_PostalAddress()
        {
            return this.postalAddress;
        }

        public void set_PostalAddress(string aa)
        {
            this.postalAddress = aa;
        }

        public string get_ActualAddress()
        {
            return this.actualAddress;
        }

        public void set_ActualAddress(string aa)
        {
            this.actualAddress = aa;
        }
        public Counterparty()
        {}

        /// <summary>
        /// Fills the instance from the reader's current record. Columns are visited in reader
        /// order, but results that depend on several columns are only computed once all of them
        /// have been seen.
        /// </summary>
        public Counterparty(IDataReader aa)
        {
            // The three name parts start at StringTable.DefaultValue(), so a missing or null
            // column leaves that value rather than null.
            string num = StringTable.DefaultValue();
            string num2 = StringTable.DefaultValue();
            string num3 = StringTable.DefaultValue();
            // Stays false unless the StructuredBankDetailsColumn is present and true, so the
            // unstructured bank text is the default choice.
            bool flag = false;
            BankDetailsInfo info = new BankDetailsInfo();
            Address address = new Address();
            Address address2 = new Address();
            for (int i = 0; i < aa.FieldCount; i++)
            {
                // Null columns are skipped entirely, and their fields keep their defaults. A null
                // LocalText707 column therefore leaves isActive false.
                if (!aa.IsDBNull(i))
                {
                    string name = aa.GetName(i);
                    // String == compares ordinally and case-sensitively. The first matching branch
                    // wins, and a column that matches no branch is ignored.
                    if (name == StringTable.LocalText698())
                    {
                        this.set_Id(aa.GetGuid(i));
                    }
                    else if (name == StringTable.LocalText707())
                    {
                        // isActive is true only when this column's Guid equals the Guid parsed
                        // from LocalText654. The parse runs each time this column is met.
                        this.IsActive(aa.GetGuid(i) == Guid.Parse(StringTable.LocalText654()));
                    }
                    else if (name == StringTable.LocalText705())
                    {
                        num = aa.GetString(i);
                    }
                    else if (name == StringTable.LocalText704())
                    {
                        num2 = aa.GetString(i);
                    }
                    else if (name == StringTable.LocalText706())
                    {
                        num3 = aa.GetString(i);
                    }
                    else if (name == StringTable.CodeColumn())
                    {
                        // The integer is stored as its decimal text in lastName; for example, 42
                        // becomes "42".
                        this.LastName(aa.GetInt32(i).ToString());
                    }
                    else if (name == StringTable.LocalText700())
                    {
                        this.set_Date(aa.GetDateTime(i));
                    }
                    else if (name == StringTable.LocalText702())
                    {
                        this.Title(aa.GetString(i));
                    }
                    else if (name == StringTable.LocalText703())
                    {
                        this.set_Phone(aa.GetString(i));
                    }
                    else if (name == StringTable.CreatedOnColumn())
                    {
                        this.set_CreatedOn(aa.GetDateTime(i));
                    }
                    else if (name == StringTable.EmailColumn())
                    {
                        this.set_Email(aa.GetString(i));
                    }
                    else if (name == StringTable.FaxColumn())
                    {
                        this.set_Fax(aa.GetString(i));
                    }
                    else if (name == StringTable.UpdatedOnColumn())
                    {
                        this.set_UpdatedOn(aa.GetDateTime(i));
                    }
                    else if (name == StringTable.InnColumn())
                    {
                        this.set_Inn(aa.GetString(i));
                    }
                    else if (name == StringTable.StructuredBankDetailsColumn())
                    {
                        flag = aa.GetBoolean(i);
                    }
                    else if (name == StringTable.BankDetailsColumn())
                    {
                        // Kept separately from the structured parts, because it is used whenever
                        // flag is false.
                        info.UnstructuredDetails = aa.GetString(i);
                    }
                    else if (name == StringTable.BankBranchColumn())
                    {
                        info.Branch = aa.GetString(i);
                    }
                    else if (name == StringTable.BankNameColumn())
                    {
                        info.Name = aa.GetString(i);
                    }
                    else if (name == StringTable.BankBikColumn())
                    {
                        info.BIK = aa.GetString(i);
                    }
                    else if (name == StringTable.CorrespondentAccountColumn())
                    {
                        info.CorrespondentAccount = aa.GetString(i);
                    }
                    else if (name == StringTable.PaymentAccountColumn())
                    {
                        info.PaymentAccount = aa.GetString(i);
                    }
                    else if (name == StringTable.PostIndexColumn())
                    {
                        // These four parts from the first address are joined into okpo after the
                        // loop.
                        address.PostIndex = aa.GetString(i);
                    }
                    else if (name == StringTable.SubjectColumn())
                    {
                        address.Subject = aa.GetString(i);
                    }
                    else if (name == StringTable.CityColumn())
                    {
                        address.City = aa.GetString(i);
                    }
                    else if (name == StringTable.StreetColumn())
                    {
                        address.Street = aa.GetString(i);
                    }
                    else if (name == StringTable.PostIndex2Column())
                    {
                        // These four parts from the second address are joined into ogrn after the
                        // loop.
                        address2.PostIndex = aa.GetString(i);
                    }
                    else if (name == StringTable.Subject2Column())
                    {
                        address2.Subject = aa.GetString(i);
                    }
                    else if (name == StringTable.City2Column())
                    {
                        address2.City = aa.GetString(i);
                    }
                    else if (name == StringTable.Street2Column())
                    {
                        address2.Street = aa.GetString(i);
                    }
                    else if (name == StringTable.LegalAddressColumn())
                    {
                        // These three address columns are stored as given, unlike the part-by-part
                        // addresses above.
                        this.set_LegalAddress(aa.GetString(i));
                    }
                    else if (name == StringTable.PostalAddressColumn())
                    {
                        this.set_PostalAddress(aa.GetString(i));
                    }
                    else if (name == StringTable.ActualAddressColumn())
                    {
                        this.set_ActualAddress(aa.GetString(i));
                    }
                }
            }
            // This must run after the loop so that isActive is final. When isActive is false,
            // firstName is just the LocalText704 column value (num2). When it is true, the parts
            // go to FormatPersonName in the order LocalText705, LocalText706, LocalText704.
            this.FirstName(this.get_IsDefault() ? TextUtils.FormatPersonName(num, num3, num2) : num2);
            // The structured column picks between the formatted BankDetailsInfo (its ToString())
            // and the raw UnstructuredDetails text.
            this.set_Kpp(flag ? info.ToString() : info.UnstructuredDetails);
            // Both addresses are joined in the same part order (PostIndex, Subject, City, Street)
            // with JoinMode.Standard.
            this.set_Okpo(TextUtils.JoinParts(address.PostIndex, address.Subject, address.City, address.Street, TextUtils.JoinMode.Standard));
            this.set_Ogrn(TextUtils.JoinParts(address2.PostIndex, address2.Subject, address2.City, address2.Street, TextUtils.JoinMode.Standard));
        }
    }
}
