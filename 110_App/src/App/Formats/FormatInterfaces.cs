/*
 * IGroupedParty adds a settable kind and a read-only value for a second slot beside the primary
 * slot of IContactBase. IDetailsProvider adds a read-only postal address to its many bases.
 */
using App.Access;
using App.Adapters2;
using App.Binding;
using App.Core2;
using App.Forms3;
using App.Import2;

namespace App.Formats
{
    public interface IGroupedParty : IContactBase, IReportable, IPayloadSource, IPersonLink, App.Binding.ITypeProvider
    {
        Status2 SecondarySlotKind { get; set; }

        IDetailItem SecondarySlotValue { get; }
    }

    public interface IDetailsProvider : IFieldItem, IReportable2, App.Import2.ITypeProvider, INameHolder, IPayloadSource, IEntityMarker, IItemVisitor, IAddressBook, IListProvider
    {
        IPostalAddress Address { get; }
    }
}
