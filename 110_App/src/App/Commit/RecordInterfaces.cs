/*
 * Declares record contracts as Get/Set method pairs flagged SpecialName, so each pair acts as one
 * readable and writable property. IOfficeEventSource extends four interfaces and adds only a sink
 * of type IRowEnumerator. The other four interfaces extend the same seven bases, so one
 * implementing object can be passed anywhere those bases are expected. Each adds its own fields:
 * sizes, flags and dates; a score; speed and level; or text with amount and expiry.
 */
using System;
using System.Runtime.CompilerServices;
using App.Adapters;
using App.Adapters2;
using App.Core2;
using App.Forms3;
using App.Import2;
using App.Quarters;
using App.Search;

namespace App.Commit
{
    public interface IOfficeEventSource : ValueSpec, IRankedEntity, IRowSource, IChangeNotifier
    {
        [SpecialName]
        IRowEnumerator GetEventSink();
        [SpecialName]
        void SetEventSink(IRowEnumerator sink);
    }

    /// <summary>
    /// Rank, Weight, CreatedOn and ModifiedOn are nullable and may be set or returned as null,
    /// while Width, Height, Depth and Ratio are plain doubles that always hold a number.
    /// </summary>
    public interface IRecordFields : IAddressWriter, IDataContext, ITypeProvider, INameHolder, IEntityMarker, IItemVisitor, INamedItem
    {
        [SpecialName]
        object GetNotes2();
        [SpecialName]
        void SetNotes(object value);
        [SpecialName]
        object GetTag();
        [SpecialName]
        void SetTag(object value);
        [SpecialName]
        string GetDescription();
        [SpecialName]
        void SetDescription(string value);
        [SpecialName]
        int? GetRank();
        [SpecialName]
        void SetRank(int? value);
        [SpecialName]
        double? GetWeight();
        /// <summary>
        /// SetRank is overloaded for int? and double?. An int argument or a bare null binds to the
        /// int? overload, because int? converts implicitly to double? but not back, so only a
        /// double or double? value reaches this one.
        /// </summary>
        [SpecialName]
        void SetRank(double? value);
        [SpecialName]
        string GetCaption();
        [SpecialName]
        void SetCaption(string value);
        [SpecialName]
        double GetWidth();
        [SpecialName]
        void SetWidth(double value);
        [SpecialName]
        double GetHeight();
        [SpecialName]
        void SetHeight(double value);
        [SpecialName]
        double GetDepth();
        [SpecialName]
        void SetDepth(double value);
        [SpecialName]
        DateTime? GetCreatedOn();
        [SpecialName]
        void SetCreatedOn(DateTime? value);
        [SpecialName]
        string GetLabel();
        [SpecialName]
        void SetLabel(string value);
        [SpecialName]
        bool GetIsLocked();
        [SpecialName]
        void SetIsLocked(bool value);
        [SpecialName]
        bool GetIsHidden();
        [SpecialName]
        void SetIsHidden(bool value);
        [SpecialName]
        bool GetIsDefault();
        [SpecialName]
        void SetIsDefault(bool value);
        [SpecialName]
        object GetPayload();
        [SpecialName]
        void SetPayload(object value);
        [SpecialName]
        double GetRatio();
        [SpecialName]
        void SetRatio(double value);
        [SpecialName]
        string GetCode();
        [SpecialName]
        void SetCode(string value);
        [SpecialName]
        DateTime? GetModifiedOn();
        [SpecialName]
        void SetModifiedOn(DateTime? value);
    }

    /// <summary>
    /// Despite its name this is an interface with the same seven bases as the other records, and it
    /// adds only a score.
    /// </summary>
    public interface ChangeEventArgs : IAddressWriter, IDataContext, ITypeProvider, INameHolder, IEntityMarker, IItemVisitor, INamedItem
    {
        [SpecialName]
        double GetScore();
        [SpecialName]
        void SetScore(double value);
    }

    /// <summary>
    /// Context is typed as object, so callers and implementers must agree on its runtime type. A
    /// mismatched cast fails at run time, not at compile time.
    /// </summary>
    public interface IMetricsRecord : IAddressWriter, IDataContext, ITypeProvider, INameHolder, IEntityMarker, IItemVisitor, INamedItem
    {
        [SpecialName]
        double GetSpeed();
        [SpecialName]
        void SetSpeed(double value);
        [SpecialName]
        string GetUnit();
        [SpecialName]
        void SetUnit(string value);
        [SpecialName]
        int GetLevel();
        [SpecialName]
        void SetLevel(int value);
        [SpecialName]
        object GetContext();
        [SpecialName]
        void SetContext(object value);
    }

    /// <summary>
    /// Amount and Limit are non-nullable doubles, while Expiry is a nullable DateTime, so only the
    /// expiry can be left unset.
    /// </summary>
    public interface ITextRecord : IAddressWriter, IDataContext, ITypeProvider, INameHolder, IEntityMarker, IItemVisitor, INamedItem
    {
        [SpecialName]
        string GetComment();
        [SpecialName]
        void SetComment(string value);
        [SpecialName]
        string GetSource();
        [SpecialName]
        void SetSource(string value);
        [SpecialName]
        string GetReference();
        [SpecialName]
        void SetReference(string value);
        [SpecialName]
        double GetAmount();
        [SpecialName]
        void SetAmount(double value);
        [SpecialName]
        DateTime? GetExpiry();
        [SpecialName]
        void SetExpiry(DateTime? value);
        [SpecialName]
        double GetLimit();
        [SpecialName]
        void SetLimit(double value);
        [SpecialName]
        bool GetIsRequired();
        [SpecialName]
        void SetIsRequired(bool value);
    }
}
