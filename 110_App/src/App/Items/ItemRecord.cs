/*
 * Holds an item's comment, source, reference, amount, optional expiry, limit and required flag as
 * plain fields with get/set pairs and no checks. Accept copies these fields into another
 * ITextRecord, along with the count, notes and name members that the class does not declare
 * itself.
 */
using System;
using AMA.DB;
using App.Adapters2;
using App.Commit;
using App.Core2;
using App.Forms3;
using App.Import2;

namespace App.Items
{
    public class ItemRecord : global::App.Commit.EntityBase, global::App.Commit.ITextRecord, global::App.Adapters2.IAddressWriter, global::App.Forms3.IDataContext, global::App.Import2.ITypeProvider, global::App.Import2.INameHolder, global::App.Core2.IEntityMarker, global::App.Core2.IItemVisitor, global::App.Import2.INamedItem
    {

        private string comment;

        private string source;

        private string reference;

        private double amount;

        /// <summary>
        /// Null means no expiry; Accept passes null through unchanged.
        /// </summary>
        private DateTime? expiry;

        private double limit;

        private bool isRequired;

        /// <summary>
        /// Returns the ItemRecord type itself rather than GetType(), so a derived class still
        /// reports ItemRecord unless it overrides this method.
        /// </summary>
        public override Type GetErrorCount()
        {
            return typeof(global::App.Items.ItemRecord);
        }
        public string GetComment()
        {
            return comment;
        }
        public void SetComment(string value)
        {
            comment = value;
        }
        public string GetSource()
        {
            return source;
        }
        public void SetSource(string value)
        {
            source = value;
        }

        public string GetReference()
        {
            return reference;
        }
        public void SetReference(string value)
        {
            reference = value;
        }
        public double GetAmount()
        {
            return amount;
        }
        public void SetAmount(double value)
        {
            amount = value;
        }
        public DateTime? GetExpiry()
        {
            return expiry;
        }
        public void SetExpiry(DateTime? value)
        {
            expiry = value;
        }
        public double GetLimit()
        {
            return limit;
        }
        public void SetLimit(double value)
        {
            limit = value;
        }
        public bool GetIsRequired()
        {
            return isRequired;
        }
        public void SetIsRequired(bool value)
        {
            isRequired = value;
        }
        public ItemRecord()
        {
        }
        /// <summary>
        /// Overwrites each of target's values rather than merging, a null expiry included. Target
        /// must also implement IAddressWriter and INameHolder, otherwise the casts throw
        /// InvalidCastException. A null target fails on the first SetCount call.
        /// </summary>
        public void Accept(ITextRecord target)
        {
            ((IAddressWriter)target).SetCount(GetCount());
            target.SetNotes(GetNotes());
            target.SetComment(GetComment());
            target.SetSource(GetSource());
            target.SetReference(GetReference());
            target.SetAmount(GetAmount());
            target.SetExpiry(GetExpiry());
            target.SetLimit(GetLimit());
            target.SetIsRequired(GetIsRequired());
            ((INameHolder)target).Name4(this.Name3());
        }
    }
}
