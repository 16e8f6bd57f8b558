/*
 * Builds display data for report rows from typed data-set rows. EventOrderComparer sorts creditor
 * account rows by number, then date, then sequence; Summary copies title, description and category
 * from an item row; Breakdown derives name, primary and secondary text from either a creditor row
 * or a bank contact, and joins item titles into Notes when rows are assigned through SetRows. Slot
 * is a plain holder of rank, weight, depth and owner. Several steps skip a value that a null-check
 * flag marks absent or that equals the resource string azR, leaving the field at its earlier
 * value.
 */
namespace Reporting
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;
    using App.Reporting;

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Slot
    {
        public byte Rank;

        public byte Weight;

        public int Depth;

        public System.Guid Owner;

        public Slot(byte rank, byte weight, int depth, System.Guid owner)
        {
            this.Rank = 0;
            this.Weight = 0;
            this.Depth = 0;
            this.Owner = System.Guid.Empty;
            this.Rank = rank;
            this.Weight = weight;
            this.Depth = depth;
            this.Owner = owner;
        }
    }

    /// <summary>
    /// Orders rows ascending by Number, then Date, then Sequence; a null Number or Sequence counts
    /// as -1 and a null Date as DateTime.MinValue, so rows with missing values sort ahead of rows
    /// holding non-negative numbers or real dates.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class EventOrderComparer:System.Collections.Generic.IComparer<global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow>
    {

        public EventOrderComparer()
        {
        }

        public int Compare(global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow first, global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow second)
        {
            long firstNumber = -1;
            if ((first.IsNumberNull() == false))
            {
                firstNumber = first.Number;
            }

            long secondNumber = -1;
            if ((second.IsNumberNull() == false))
            {
                secondNumber = second.Number;
            }

            int result;
            // Example: numbers 7 and 7 with equal dates and sequences null and 2 compare as -1
            // against 2, so the first row sorts first; numbers 3 and 9 return a negative result
            // without reading any dates.
            if ((firstNumber == secondNumber))
            {
                System.DateTime firstDate = System.DateTime.MinValue;
                // Date is read only when IsColumn2Null is false, and Sequence below only when
                // IsColumn13Null is false, so those flags guard these columns.
                if ((first.IsColumn2Null() == false))
                {
                    firstDate = first.Date;
                }

                System.DateTime secondDate = System.DateTime.MinValue;
                if ((second.IsColumn2Null() == false))
                {
                    secondDate = second.Date;
                }

                if ((System.DateTime.Compare(firstDate, secondDate) == 0))
                {
                    long firstSequence = -1;
                    if ((first.IsColumn13Null() == false))
                    {
                        firstSequence = first.Sequence;
                    }

                    long secondSequence = -1;
                    if ((second.IsColumn13Null() == false))
                    {
                        secondSequence = second.Sequence;
                    }

                    result = firstSequence.CompareTo(secondSequence);
                }
                else
                {
                    result = System.DateTime.Compare(firstDate, secondDate);
                }

            }
            else
            {
                result = firstNumber.CompareTo(secondNumber);
            }

            return result;
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Summary
    {
        public global::CreditorRegistry.F.ItemRow Source;

        public string Title;

        public int Width;

        public int Height;

        public int Count;

        public string Description;

        public string Category;

        public long Amount;

        public Breakdown Details;

        /// <summary>
        /// Title stays empty when item.B equals the azR resource string under a case-sensitive
        /// comparison; Description and Category stay null when item.h() or item.i() returns true,
        /// and Width, Height, Count, Amount and Details are not set here.
        /// </summary>
        public Summary(global::CreditorRegistry.F.ItemRow item)
        {
            this.Title = string.Empty;
            this.Source = item;
            if ((Microsoft.VisualBasic.CompilerServices.Operators.CompareString(this.Source.B, global::App.Resources.StringTable.azR(), false) != 0))
            {
                this.Title = item.B;
            }

            if ((item.h() == false))
            {
                this.Description = item.b;
            }

            if ((item.i() == false))
            {
                // The category label comes from GetKindLabel, given item.C cast to CreditorRole
                // together with item.c.
                this.Category = global::AppointmentSync.RecordService2.GetKindLabel(((global::AppointmentSync.CreditorRole)(item.C)), item.c);
            }

        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Breakdown
    {
        public global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow Row;

        public global::CreditorRegistry.BankContactCollection.ContactRow Options;

        public string Name;

        public string Primary;

        public string Secondary;

        public double Ratio;

        public double Minimum;

        public double Threshold;

        public string Notes;
        
        /// <summary>
        /// Assigned only through SetRows, which also rebuilds Notes; GetRows hands back the stored
        /// array reference itself.
        /// </summary>
        private System.Data.DataRow[] rows;

        [System.Runtime.CompilerServices.SpecialName()]
        public System.Data.DataRow[] GetRows()
        {
            return this.rows;
        }

        /// <summary>
        /// Stores the array, then rebuilds Notes from scratch by appending each row's B text
        /// followed by the LocalText487 separator, skipping rows whose B equals azR. Every element
        /// must be an ItemRow or the cast throws InvalidCastException, and a null array throws on
        /// Length after the field is already stored.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName()]
        public void SetRows(System.Data.DataRow[] value)
        {
            this.rows = value;
            this.Notes = string.Empty;
            System.Data.DataRow[] items = this.rows;
            for (int i = 0; (i < items.Length); i = (i + 1))
            {
                global::CreditorRegistry.F.ItemRow item = ((global::CreditorRegistry.F.ItemRow)(items[i]));
                if ((Microsoft.VisualBasic.CompilerServices.Operators.CompareString(item.B, global::App.Resources.StringTable.azR(), false) != 0))
                {
                    this.Notes = (this.Notes + (item.B + global::App.Resources.StringTable.LocalText487()));
                }

            }

            // Drops the last two characters when Notes ends with the separator, which removes the
            // trailing separator provided it is two characters long; rows with titles B1 and B2
            // give B1, separator, B2.
            if (((this.Notes.Length > 0) 
                        && this.Notes.EndsWith(global::App.Resources.StringTable.LocalText487())))
            {
                this.Notes = this.Notes.Remove((this.Notes.Length - 2), 2);
            }

        }

        /// <summary>
        /// Threshold starts at -1 in both constructors, Ratio and Minimum stay zero, and Notes
        /// stays null until SetRows runs.
        /// </summary>
        public Breakdown(global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow row, global::CreditorRegistry.BankContactCollection.ContactRow contact)
        {
            this.Threshold = -1;
            this.Options = contact;
            this.Row = row;
            // IIf evaluates both branches and returns object, hence the string conversion; Name is
            // Row.e when it is non-empty, otherwise Row.Status.
            this.Name = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.Interaction.IIf((this.Row.e.Length > 0), this.Row.e, this.Row.Status));
            this.Secondary = global::DataAccess.DataSetLoader.GetRowColumns(this.Row)[2];
            // Primary uses column 2 of GetRowColumns, the same as Secondary, unless the contact's
            // group Guid a equals the one for CreditorGroup.Person2, in which case it uses column
            // 1.
            if ((this.Options.a != global::App.Data4.RecordHelper.GetEnumGuid(((System.Enum)(global::App.Data4.RecordHelper.CreditorGroup.Person2)))))
            {
                this.Primary = global::DataAccess.DataSetLoader.GetRowColumns(this.Row)[2];
            }
            else
            {
                this.Primary = global::DataAccess.DataSetLoader.GetRowColumns(this.Row)[1];
            }

        }

        public Breakdown(global::CreditorRegistry.BankContactCollection.ContactRow contact)
        {
            this.Threshold = -1;
            this.Options = contact;
            this.Name = global::DataAccess.AddressRepository.FormatWithParts(contact);
            this.Secondary = global::DataAccess.AddressRepository.GetShortAddress(contact.A);
            // Outside the Person2 group Primary just repeats the short address built for
            // Secondary.
            if ((this.Options.a != global::App.Data4.RecordHelper.GetEnumGuid(((System.Enum)(global::App.Data4.RecordHelper.CreditorGroup.Person2)))))
            {
                this.Primary = this.Secondary;
            }
            else
            {
                // When Bp, Bq and Br are all true Primary is empty; otherwise each false flag
                // appends its label, value and separator, so Bp false, Bq true and Br false gives
                // the aFk label with u, then the aFl label with v.
                if (((contact.Bp() && contact.Bq()) 
                            && contact.Br()))
                {
                    this.Primary = string.Empty;
                }
                else
                {
                    this.Primary = string.Empty;
                    if ((contact.Bp() == false))
                    {
                        this.Primary = (this.Primary + (global::App.Resources.StringTable.aFk() + (contact.u + global::App.Resources.StringTable.LocalText487())));
                    }

                    if ((contact.Bq() == false))
                    {
                        this.Primary = (this.Primary + (global::App.Resources.StringTable.aFL() + (contact.V + global::App.Resources.StringTable.LocalText487())));
                    }

                    if ((contact.Br() == false))
                    {
                        this.Primary = (this.Primary + (global::App.Resources.StringTable.aFl() + (contact.v + global::App.Resources.StringTable.LocalText487())));
                    }

                    // TrimEnd removes any trailing commas and spaces from the joined text.
                    this.Primary = this.Primary.TrimEnd(new char[] {
                                ',',
                                ' '});
                }

            }

        }
    }
}
