/*
 * Keeps three detail slots, each created as an AddressBuilder on first read, and two selectors
 * that pick one of them. SlotFor maps a Status2 value to a slot, and PrimarySlotValue and
 * SecondarySlotValue apply it to SlotKind and SecondarySlotKind. Setters replace a slot outright,
 * and storing null makes the next read create a new AddressBuilder.
 */
using App.Binding;
using App.Access;
using App.Adapters2;
using App.Formats;

namespace App.Items
{
    public class SlotHolder : IGroupedParty, IContactBase, App.Forms3.y, IPayloadSource, IPersonLink, App.Binding.ITypeProvider
    {
        IDetailItem primarySlot;
        IDetailItem secondarySlot;
        IDetailItem tertiarySlot;

        /// <summary>
        /// ActiveAlt gives the tertiary slot through Owner and B gives the secondary slot through
        /// ResolvedType. Active or any other value gives the primary slot through GetSection.
        /// </summary>
        public IDetailItem SlotFor(Status2 kind)
        {
            switch (kind)
            {
                case Status2.ActiveAlt:
                    return Owner;
                case Status2.B:
                    return ResolvedType;
                case Status2.Active:
                default:
                    return this.GetSection();
            }
        }

        /// <summary>
        /// Both selectors default to ActiveAlt, so on a new instance PrimarySlotValue and
        /// SecondarySlotValue both return the same Owner object.
        /// </summary>
        Status2 slotKind = Status2.ActiveAlt;
        public Status2 SlotKind
        {
            get
            {
                return slotKind;
            }
            set
            {
                slotKind = value;
            }
        }

        public IDetailItem PrimarySlotValue
        {
            get 
            {
                return this.SlotFor(this.SlotKind); 
            }
        }

        Status2 secondarySlotKind = Status2.ActiveAlt;
        public Status2 SecondarySlotKind
        {
            get
            {
                return secondarySlotKind;
            }
            set
            {
                secondarySlotKind = value;
            }
        }

        public IDetailItem SecondarySlotValue
        {
            get 
            {
                return this.SlotFor(this.SecondarySlotKind); 
            }
        }

        public IDetailItem PrimarySlot
        {
            set { primarySlot = value; }
        }

        public IDetailItem GetSection()
        {
            if (primarySlot == null)
            {
                primarySlot = new AddressBuilder();
            }
            return primarySlot;
        }

        public IDetailItem SecondarySlot
        {
            set { secondarySlot = value; }
        }

        public IDetailItem ResolvedType
        {
            get
            {
                if (secondarySlot == null)
                {
                    secondarySlot = new AddressBuilder();
                }
                return secondarySlot;
            }
        }

        public IDetailItem TertiarySlot
        {
            set { tertiarySlot = value; }
        }

        public IDetailItem Owner
        {
            get
            {
                if (tertiarySlot == null)
                {
                    tertiarySlot = new AddressBuilder();
                }
                return tertiarySlot;
            }
        }

        /// <summary>
        /// Passes target first and this instance second to PartyHelper.CopyPartyBase.
        /// </summary>
        public void CopyTo(IContactBase target)
        {
            PartyHelper.CopyPartyBase(target, this);
        }
    }
}
