/*
 * Defines entity classes that hold flat field values and copy them into records reached through
 * interfaces. EntityBase keeps a count and a string note, and each class overrides GetErrorCount
 * to return its own Type. CollectionSource.Resolve compares that Type for an exact match to choose
 * a record kind and a copy method. DetailedEntity, BasicEntity and MeasureEntity each add getter
 * and setter pairs and a CopyTo method that writes the base values, the class's own values and the
 * name from Name3 into the target. No setter here validates or converts its value.
 */
using System;

using App.Adapters2;
using App.Core2;
using App.Forms3;
using App.Import2;

namespace App.Commit
{
    /// <summary>
    /// Abstract, so only its subclasses are created; it holds the count and the string notes that
    /// each CopyTo method passes on.
    /// </summary>
    public abstract class EntityBase : ItemBase, IAddressWriter, IDataContext, ITypeProvider, INameHolder, IEntityMarker, IItemVisitor, INamedItem
    {
        /// <summary>
        /// Returns the declaring class's Type; subclasses override it so the resolver can dispatch
        /// by exact Type equality.
        /// </summary>
        public override Type GetErrorCount()
        {
            return typeof(EntityBase);
        }

        private int count;
        public int GetCount()
        {
            return this.count;
        }

        public void SetCount(int value)
        {
            this.count = value;
        }

        /// <summary>
        /// The base notes are a string; DetailedEntity keeps a separate object value under its own
        /// SetNotes overload.
        /// </summary>
        private string notes;
        public string GetNotes()
        {
            return this.notes;
        }

        public void SetNotes(string value)
        {
            this.notes = value;
        }
    }
}

namespace App.Items
{
    using App.Commit;

    /// <summary>
    /// Entity with the widest field set; CollectionSource turns it into a transaction report
    /// through CopyToDetailed.
    /// </summary>
    public class DetailedEntity : EntityBase, IRecordFields
    {
        private object notes2;
        private object tag;
        private string description;
        private int? rank;
        private double? weight;
        private string caption;
        private double width;
        private double height;
        private double depth;
        private bool isActive;
        private DateTime? createdOn;
        private string label;
        private bool isLocked;
        private bool isHidden;
        private bool isDefault;
        private bool isDeleted;
        private object payload;
        private bool isDirty;
        private double ratio;
        private string code;
        private DateTime? modifiedOn;
        /// <summary>
        /// Identifies this class to the resolver; a subclass that does not override it is treated
        /// as DetailedEntity.
        /// </summary>
        public override Type GetErrorCount()
        {
            return typeof(DetailedEntity);
        }

        public object GetNotes2()
        {
            return this.notes2;
        }

        /// <summary>
        /// Writes notes2, not the base notes. Through a DetailedEntity reference even a string
        /// argument binds here, since C# prefers an applicable method declared in the more derived
        /// class; through an EntityBase reference the base string version runs.
        /// </summary>
        public void SetNotes(object value)
        {
            this.notes2 = value;
        }

        public object GetTag()
        {
            return this.tag;
        }

        public void SetTag(object value)
        {
            this.tag = value;
        }

        public string GetDescription()
        {
            return this.description;
        }

        public void SetDescription(string value)
        {
            this.description = value;
        }

        public int? GetRank()
        {
            return this.rank;
        }

        public void SetRank(int? value)
        {
            this.rank = value;
        }

        public double? GetWeight()
        {
            return this.weight;
        }

        /// <summary>
        /// A second SetRank overload taking double?; it stores weight, the value GetWeight returns,
        /// and leaves rank untouched.
        /// </summary>
        public void SetRank(double? value)
        {
            this.weight = value;
        }

        public string GetCaption()
        {
            return this.caption;
        }

        public void SetCaption(string value)
        {
            this.caption = value;
        }

        public double GetWidth()
        {
            return this.width;
        }

        public void SetWidth(double value)
        {
            this.width = value;
        }

        public double GetHeight()
        {
            return this.height;
        }

        public void SetHeight(double value)
        {
            this.height = value;
        }

        public double GetDepth()
        {
            return this.depth;
        }

        public void SetDepth(double value)
        {
            this.depth = value;
        }

        public bool IsActive()
        {
            return this.isActive;
        }

        public void SetIsActive(bool value)
        {
            this.isActive = value;
        }

        public DateTime? GetCreatedOn()
        {
            return this.createdOn;
        }

        public void SetCreatedOn(DateTime? value)
        {
            this.createdOn = value;
        }

        public string GetLabel()
        {
            return this.label;
        }

        public void SetLabel(string value)
        {
            this.label = value;
        }

        public bool GetIsLocked()
        {
            return this.isLocked;
        }

        public void SetIsLocked(bool value)
        {
            this.isLocked = value;
        }

        public bool GetIsHidden()
        {
            return this.isHidden;
        }

        public void SetIsHidden(bool value)
        {
            this.isHidden = value;
        }

        public bool GetIsDefault()
        {
            return this.isDefault;
        }

        public void SetIsDefault(bool value)
        {
            this.isDefault = value;
        }

        public bool IsDeleted()
        {
            return this.isDeleted;
        }

        public void SetIsDeleted(bool value)
        {
            this.isDeleted = value;
        }

        public object GetPayload()
        {
            return this.payload;
        }

        public void SetPayload(object value)
        {
            this.payload = value;
        }

        public bool IsDirty()
        {
            return this.isDirty;
        }

        public void SetIsDirty(bool value)
        {
            this.isDirty = value;
        }

        public double GetRatio()
        {
            return this.ratio;
        }

        public void SetRatio(double value)
        {
            this.ratio = value;
        }

        public string GetCode()
        {
            return this.code;
        }

        public void SetCode(string value)
        {
            this.code = value;
        }

        public DateTime? GetModifiedOn()
        {
            return this.modifiedOn;
        }

        public void SetModifiedOn(DateTime? value)
        {
            this.modifiedOn = value;
        }

        public DetailedEntity()
        {
        }

        /// <summary>
        /// Copies every field except isActive, isDeleted and isDirty. The count and the base string
        /// notes go through IAddressWriter casts and the name through an INameHolder cast, so the
        /// target must implement those interfaces as well or the cast throws InvalidCastException.
        /// </summary>
        public void CopyToDetailed(IRecordFields target)
        {
            target.SetNotes(this.GetNotes2());
            target.SetTag(this.GetTag());
            ((IAddressWriter)target).SetCount(this.GetCount());
            ((IAddressWriter)target).SetNotes(this.GetNotes());
            target.SetDescription(this.GetDescription());
            target.SetRank(this.GetRank());
            // A double? argument can only bind to an overload accepting double?, not to the int?
            // one used on the line above.
            target.SetRank(this.GetWeight());
            target.SetCaption(this.GetCaption());
            target.SetWidth(this.GetWidth());
            target.SetHeight(this.GetHeight());
            target.SetDepth(this.GetDepth());
            target.SetCreatedOn(this.GetCreatedOn());
            target.SetLabel(this.GetLabel());
            target.SetIsLocked(this.GetIsLocked());
            target.SetIsHidden(this.GetIsHidden());
            target.SetIsDefault(this.GetIsDefault());
            target.SetPayload(this.GetPayload());
            target.SetRatio(this.GetRatio());
            target.SetCode(this.GetCode());
            target.SetModifiedOn(this.GetModifiedOn());
            ((INameHolder)target).Name4(this.Name3());
        }
    }

    /// <summary>
    /// Entity that CollectionSource turns into a schedule item.
    /// </summary>
    public class BasicEntity : EntityBase, IMetricsRecord
    {
        private double speed;
        private string unit;
        private int level;
        private object context;
        public override Type GetErrorCount()
        {
            return typeof(BasicEntity);
        }

        public double GetSpeed()
        {
            return this.speed;
        }

        public void SetSpeed(double value)
        {
            this.speed = value;
        }

        public string GetUnit()
        {
            return this.unit;
        }

        public void SetUnit(string value)
        {
            this.unit = value;
        }

        public int GetLevel()
        {
            return this.level;
        }

        public void SetLevel(int value)
        {
            this.level = value;
        }

        public object GetContext()
        {
            return this.context;
        }

        public void SetContext(object value)
        {
            this.context = value;
        }

        public BasicEntity()
        {
        }

        /// <summary>
        /// Copies the base count and notes, the four own fields and the name; only the count and
        /// the name go through casts, and the notes are set through IMetricsRecord itself.
        /// </summary>
        public void CopyToBasic(IMetricsRecord target)
        {
            ((IAddressWriter)target).SetCount(this.GetCount());
            target.SetNotes(this.GetNotes());
            target.SetSpeed(this.GetSpeed());
            target.SetUnit(this.GetUnit());
            target.SetLevel(this.GetLevel());
            target.SetContext(this.GetContext());
            ((INameHolder)target).Name4(this.Name3());
        }
    }

    /// <summary>
    /// Entity with a single score; it implements ChangeEventArgs, the same type as its copy target,
    /// and CollectionSource turns it into a transaction list.
    /// </summary>
    public class MeasureEntity : EntityBase, ChangeEventArgs
    {
        private double score;
        public override Type GetErrorCount()
        {
            return typeof(MeasureEntity);
        }

        public double GetScore()
        {
            return this.score;
        }

        public void SetScore(double value)
        {
            this.score = value;
        }

        public MeasureEntity()
        {
        }

        /// <summary>
        /// Writes the count, notes, score and name into the target, with the same casts as the
        /// other copy methods.
        /// </summary>
        public void CopyToMeasure(ChangeEventArgs target)
        {
            ((IAddressWriter)target).SetCount(this.GetCount());
            target.SetNotes(this.GetNotes());
            target.SetScore(this.GetScore());
            ((INameHolder)target).Name4(this.Name3());
        }
    }
}
