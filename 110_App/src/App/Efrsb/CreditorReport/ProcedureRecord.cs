/*
 * Holds one procedure line item as plain fields with Get/Set accessors. A record is filled from a
 * database reader or from a CreditorRegistry row, or is created empty. The reader constructor
 * walks every column, skips DB nulls and maps the column names it recognises onto fields. Unknown
 * columns are ignored, so a field keeps its default (Guid.Empty, 0, null or false) when its column
 * is absent or null. Status and IsLocked are excluded from JSON and are not set by any
 * constructor, so callers must assign them afterwards.
 */
using System;
using System.Data;
using CreditorRegistry;
using Newtonsoft.Json;
using App.Calendar2;
using App.Resources;

namespace App.Efrsb.CreditorReport
{
    public class ProcedureRecord
    {
        private Guid procedureId;

        private DateTime createdAt;

        private DateTime? modifiedAt;

        private bool isActive;

        private decimal total;

        private decimal? discount;

        private string code;

        private string title;

        private DateTime? closedAt;

        private string note;

        private string summary;

        private Guid ownerId;

        private int quantity;

        private int sequence;

        private Guid groupId;

        /// <summary>
        /// Holds a row from the bank contact collection; it is exposed only through the Status
        /// property.
        /// </summary>
        private BankContactCollection.ContactRow status;

        private bool isLocked;

        public Guid GetProcedureId()
        {
            return procedureId;
        }

        public void SetProcedureId(Guid value)
        {
            procedureId = value;
        }

        public DateTime GetCreatedAt()
        {
            return createdAt;
        }

        public void SetCreatedAt(DateTime value)
        {
            createdAt = value;
        }

        public DateTime? GetModifiedAt()
        {
            return modifiedAt;
        }

        public void SetModifiedAt(DateTime? value)
        {
            modifiedAt = value;
        }

        public bool GetIsActive()
        {
            return isActive;
        }

        public void SetIsActive(bool value)
        {
            isActive = value;
        }

        public decimal GetTotal()
        {
            return total;
        }

        public void SetTotal(decimal value)
        {
            total = value;
        }

        public decimal? GetDiscount()
        {
            return discount;
        }

        public void SetDiscount(decimal? value)
        {
            discount = value;
        }

        public string GetCode()
        {
            return code;
        }

        public void SetCode(string value)
        {
            code = value;
        }

        public string GetTitle()
        {
            return title;
        }

        public void SetTitle(string value)
        {
            title = value;
        }

        public DateTime? GetClosedAt()
        {
            return closedAt;
        }

        public void SetClosedAt(DateTime? value)
        {
            closedAt = value;
        }

        public string GetNote()
        {
            return note;
        }

        public void SetNote(string value)
        {
            note = value;
        }

        public string GetSummary()
        {
            return summary;
        }

        public void SetSummary(string value)
        {
            summary = value;
        }

        public Guid GetOwnerId()
        {
            return ownerId;
        }

        public void SetOwnerId(Guid value)
        {
            ownerId = value;
        }

        public int GetQuantity()
        {
            return quantity;
        }

        public void SetQuantity(int value)
        {
            quantity = value;
        }

        public int GetSequence()
        {
            return sequence;
        }

        public void SetSequence(int value)
        {
            sequence = value;
        }

        public Guid GetGroupId()
        {
            return groupId;
        }

        public void SetGroupId(Guid value)
        {
            groupId = value;
        }

        /// <summary>
        /// The attribute keeps this row reference out of JSON serialization.
        /// </summary>
        [JsonIgnore]
        public BankContactCollection.ContactRow Status
        {
            get
            {
                return status;
            }
            set
            {
                status = value;
            }
        }

        [JsonIgnore]
        public bool IsLocked
        {
            get
            {
                return isLocked;
            }
            set
            {
                isLocked = value;
            }
        }

        /// <summary>
        /// Reads each column by its position i and matches it by name, so column order does not
        /// matter. If a name appeared twice, the later column would overwrite the value from the
        /// earlier one.
        /// </summary>
        public ProcedureRecord(IDataReader dr)
        {
            for (int i = 0; i < dr.FieldCount; i++)
            {
                // Skips DB null columns entirely, so the matching field keeps its default; this is
                // how ModifiedAt, Discount and ClosedAt stay null.
                if (!dr.IsDBNull(i))
                {
                    string nm = dr.GetName(i);
                    // Switches on a hash of the column name for a quick dispatch. Each case then
                    // compares the full string, because different names can share a hash; on a
                    // mismatch the case just breaks and nothing is set.
                    switch (Fnv1aHasher.ComputeHash(nm))
                    {
                        case 839629629:
                            if (nm == StringTable.LocalText700())
                            {
                                SetCreatedAt(dr.GetDateTime(i));
                            }

                            break;
                        case 1176581963:
                            if (nm == StringTable.OwnerIdColumn())
                            {
                                SetOwnerId(dr.GetGuid(i));
                            }

                            break;
                        case 1188733360:
                            if (nm == StringTable.LocalText701())
                            {
                                SetModifiedAt(dr.GetDateTime(i));
                            }

                            break;
                        case 1621848653u:
                            if (nm == StringTable.LocalText696())
                            {
                                SetProcedureId(dr.GetGuid(i));
                            }

                            break;
                        case 1626275200u:
                            if (nm == StringTable.SummaryColumn())
                            {
                                SetSummary(dr.GetString(i));
                            }

                            break;
                        case 1968798311u:
                            if (nm == StringTable.IsActiveColumn())
                            {
                                SetIsActive(dr.GetBoolean(i));
                            }

                            break;
                        case 2088252948u:
                            if (nm == StringTable.SequenceColumn())
                            {
                                // The column value may arrive as a byte or a short, and both widen
                                // to int. Any other runtime type, such as int or long, is ignored
                                // and Sequence stays 0.
                                object value6 = dr.GetValue(i);
                                if (value6 is byte)
                                {
                                    SetSequence((byte)value6);
                                }
                                else if (value6 is short)
                                {
                                    SetSequence((short)value6);
                                }
                            }

                            break;
                        case 2627078329u:
                            if (nm == StringTable.LocalText698())
                            {
                                SetGroupId(dr.GetGuid(i));
                            }

                            break;
                        case 3173290095u:
                            if (nm == StringTable.CodeColumn())
                            {
                                SetCode(dr.GetString(i));
                            }

                            break;
                        case 3932052754u:
                            if (nm == StringTable.DiscountColumn())
                            {
                                // GetDecimal returns a plain decimal, so Discount holds a value
                                // whenever this column is present and not null.
                                SetDiscount(dr.GetDecimal(i));
                            }

                            break;
                        case 4068857227u:
                            if (nm == StringTable.LocalText699())
                            {
                                SetTotal(dr.GetDecimal(i));
                            }

                            break;
                        case 4108302520u:
                            if (nm == StringTable.CachedString708())
                            {
                                // Uses the same widening rule as Sequence: a byte or short is
                                // accepted, and any other type leaves Quantity at 0.
                                object value7 = dr.GetValue(i);
                                if (value7 is byte)
                                {
                                    SetQuantity((byte)value7);
                                }
                                else if (value7 is short)
                                {
                                    SetQuantity((short)value7);
                                }
                            }

                            break;
                        case 4171456025u:
                            if (nm == StringTable.NoteColumn())
                            {
                                SetNote(dr.GetString(i));
                            }

                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Creates an empty record in which every field keeps its default.
        /// </summary>
        public ProcedureRecord()
        {
        }

        /// <summary>
        /// Copies four values, each only when its paired null check on the row is false. A typed
        /// DataSet accessor throws on a DB null value, so these guards are needed. All other fields
        /// stay at their defaults.
        /// </summary>
        public ProcedureRecord(CreditorRegistryDataSet.CreditorRegistryRow pe)
        {
            if (!pe.IsStatusNull())
            {
                SetTotal(pe.Fee2);
            }

            if (!pe.IsColumn51Null())
            {
                SetModifiedAt(pe.CreatedDate);
            }

            if (!pe.IsLevelNull())
            {
                SetCode(pe.Address);
            }

            if (!pe.IsKindNull())
            {
                SetSummary(pe.Title2);
            }
        }
    }
}
