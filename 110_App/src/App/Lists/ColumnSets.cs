/*
 * Holds static column definitions for report records and returns one of four fixed column arrays
 * for a given record. SelectColumns makes two tests: PartyDispatcher.IsEnabled, read on every
 * call, and whether the type from the record's GetErrorCount implements IFieldItem (legal arrays)
 * or not (natural arrays). Every column is built once, when the class is first used, and the same
 * instances are shared by every array that lists them. RecordBinder and ItemBinding read and
 * compare record values through the returned array.
 */
using AddressSheets;
using App.Access;
using App.Adapters2;
using App.Binding;
using App.Calendar.Services;
using App.Controls;
using App.Forms3;
using App.Resources;

namespace App.Lists
{
    class ColumnSets
    {
        /// <summary>
        /// Returns the shared static array itself, not a copy, so a change to it would reach every
        /// caller. With the flag on, a legal record gets 36 columns and a natural one 28; with it
        /// off, 28 and 20.
        /// </summary>
        public static IControlHost[] SelectColumns(IReportable2 item)
        {
            if (PartyDispatcher.IsEnabled)
            {
                if (!typeof(IFieldItem).IsAssignableFrom(item.GetErrorCount()))
                {
                    return extendedNaturalColumns;
                }
                return extendedLegalColumns;
            }
            if (!typeof(IFieldItem).IsAssignableFrom(item.GetErrorCount()))
            {
                return naturalColumns;
            }
            return legalColumns;
        }

        /// <summary>
        /// The value, name and entry groups each define four sources with the same leading string:
        /// a property read of Bvc, a path through one BvC descriptor, and property reads of BvD and
        /// Bvd. Within a group the sources differ only in their second string.
        /// </summary>
        private static IControlHost valueSource1 = new PropertyColumn(StringTable.BCx(), StringTable.BwA(), StringTable.Bvc());

        private static IControlHost valueSource2 = new PathTextBinding(StringTable.BCx(), StringTable.Bwa(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BvC(), default(int?), string.Empty, false)
        }, new TextRestriction(default(int?), default(bool?), new ControlAction(TextRestriction.GetSharedInstance().I)));

        private static IControlHost valueSource3 = new PropertyColumn(StringTable.BCx(), StringTable.BwB(), StringTable.BvD());

        private static IControlHost valueSource4 = new PropertyColumn(StringTable.BCx(), StringTable.Bwb(), StringTable.Bvd());

        private static IControlHost nameSource1 = new PropertyColumn(StringTable.BCx(), StringTable.BwC(), StringTable.Bvc());

        private static IControlHost nameSource2 = new PathTextBinding(StringTable.BCx(), StringTable.Bwc(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BvC(), default(int?), string.Empty, false)
        }, new TextRestriction(default(int?), default(bool?), new ControlAction(TextRestriction.GetSharedInstance().I)));

        private static IControlHost nameSource3 = new PropertyColumn(StringTable.BCx(), StringTable.BwD(), StringTable.BvD());

        private static IControlHost nameSource4 = new PropertyColumn(StringTable.BCx(), StringTable.Bwd(), StringTable.Bvd());

        /// <summary>
        /// These four read PartyDispatcher.IsEnabled once, when the class initializes, to choose
        /// their second string. SelectColumns reads the same flag on every call, so a later change
        /// of the flag switches arrays but not these strings.
        /// </summary>
        private static IControlHost entrySource1 = new PropertyColumn(StringTable.BCx(), PartyDispatcher.IsEnabled ? StringTable.BwE() : StringTable.BiO(), StringTable.Bvc());

        private static IControlHost entrySource2 = new PathTextBinding(StringTable.BCx(), PartyDispatcher.IsEnabled ? StringTable.Bwe() : StringTable.Bin(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BvC(), default(int?), string.Empty, false)
        }, new TextRestriction(default(int?), default(bool?), new ControlAction(TextRestriction.GetSharedInstance().I)));

        private static IControlHost entrySource3 = new PropertyColumn(StringTable.BCx(), PartyDispatcher.IsEnabled ? StringTable.BwF() : StringTable.Bio(), StringTable.BvD());

        private static IControlHost entrySource4 = new PropertyColumn(StringTable.BCx(), PartyDispatcher.IsEnabled ? StringTable.BwG() : StringTable.Bwf(), StringTable.Bvd());

        /// <summary>
        /// Each wrapper takes one source; the arrays list only the wrappers, never the sources.
        /// Wrappers are declared after their sources because static initializers run in textual
        /// order.
        /// </summary>
        private static IControlHost valueColumn1 = new ItemValueAdapter(valueSource1);

        private static IControlHost valueColumn2 = new ItemValueAdapter(valueSource2);

        private static IControlHost valueColumn3 = new ItemValueAdapter(valueSource3);

        private static IControlHost valueColumn4 = new ItemValueAdapter(valueSource4);

        private static IControlHost nameColumn1 = new ItemNameAdapter(nameSource1);

        private static IControlHost nameColumn2 = new ItemNameAdapter(nameSource2);

        private static IControlHost nameColumn3 = new ItemNameAdapter(nameSource3);

        private static IControlHost nameColumn4 = new ItemNameAdapter(nameSource4);

        /// <summary>
        /// Entry wrappers appear in all four arrays; value and name wrappers appear only in the two
        /// extended arrays.
        /// </summary>
        private static IControlHost entryColumn1 = new EntryValueAdapter(entrySource1);

        private static IControlHost entryColumn2 = new EntryValueAdapter(entrySource2);

        private static IControlHost entryColumn3 = new EntryValueAdapter(entrySource3);

        private static IControlHost entryColumn4 = new EntryValueAdapter(entrySource4);

        /// <summary>
        /// Required columns head every array. The legal arrays list them as 2, 1, 3, the natural
        /// arrays as 1, 2, 3.
        /// </summary>
        private static IControlHost legalRequiredColumn1 = new RequiredPropertyColumn(StringTable.ao(), StringTable.lI(), StringTable.TY());

        private static IControlHost legalRequiredColumn2 = new RequiredPropertyColumn(StringTable.ao(), StringTable.Bwg(), StringTable.BeU());

        private static IControlHost legalRequiredColumn3 = new RequiredPropertyColumn(StringTable.ao(), StringTable.BwH(), StringTable.Bvk());

        /// <summary>
        /// These read BeQ, Beq and Bep directly under the Bwh string. shippingColumn1, 3 and 2
        /// reach the same three names one level down, through a BwP segment.
        /// </summary>
        private static IControlHost naturalRequiredColumn1 = new RequiredPropertyColumn(StringTable.Bwh(), StringTable.BwI(), StringTable.BeQ());

        private static IControlHost naturalRequiredColumn2 = new RequiredPropertyColumn(StringTable.Bwh(), StringTable.Bwi(), StringTable.Beq());

        private static IControlHost naturalRequiredColumn3 = new RequiredPropertyColumn(StringTable.Bwh(), StringTable.BwJ(), StringTable.Bep());

        /// <summary>
        /// generalColumn and then multilineColumn follow the entry columns in every array.
        /// </summary>
        private static IControlHost multilineColumn = new MultilineColumn(StringTable.ao(), StringTable.Bwj(), StringTable.BvE());

        private static IControlHost generalColumn = new PropertyColumn(StringTable.ao(), StringTable.BwK(), StringTable.Bve());

        /// <summary>
        /// Party columns share the Bwk leading string. The legal arrays list all seven; the natural
        /// arrays keep only partyColumn2.
        /// </summary>
        private static IControlHost partyColumn1 = new PropertyColumn(StringTable.Bwk(), StringTable.BwL(), StringTable.adJ());

        /// <summary>
        /// partyColumn2 and partyColumn3 bind their ControlAction to different members of
        /// TextRestriction's shared instance, g and h.
        /// </summary>
        private static IControlHost partyColumn2 = new PathTextBinding(StringTable.Bwk(), StringTable.Bwl(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.adi(), default(int?), string.Empty, false)
        }, new TextRestriction(default(int?), default(bool?), new ControlAction(TextRestriction.GetSharedInstance().g)));

        private static IControlHost partyColumn3 = new PathTextBinding(StringTable.Bwk(), StringTable.BwM(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BvN(), default(int?), string.Empty, false)
        }, new TextRestriction(default(int?), default(bool?), new ControlAction(TextRestriction.GetSharedInstance().h)));

        private static IControlHost partyColumn4 = new PropertyColumn(StringTable.Bwk(), StringTable.Bwm(), StringTable.Bvn());

        private static IControlHost partyColumn5 = new PropertyColumn(StringTable.Bwk(), StringTable.BwN(), StringTable.BvO());

        /// <summary>
        /// partyColumn6 and partyColumn7 set only the second TextRestriction argument, to true, and
        /// pass no action.
        /// </summary>
        private static IControlHost partyColumn6 = new PathTextBinding(StringTable.Bwk(), StringTable.Bwn(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BvP(), default(int?), string.Empty, false)
        }, new TextRestriction(default(int?), true, null));

        private static IControlHost partyColumn7 = new PathTextBinding(StringTable.Bwk(), StringTable.BwO(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.Bvo(), default(int?), string.Empty, false)
        }, new TextRestriction(default(int?), true, null));

        /// <summary>
        /// Shipping paths step through a BwP descriptor carrying a new ShippingInfo, then name one
        /// member. Each field builds its own ShippingInfo, and none has a restriction.
        /// </summary>
        private static IControlHost shippingColumn1 = new PathTextBinding(StringTable.Bwh(), StringTable.Bwo(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BwP(), default(int?), new ShippingInfo(), false),
            new ColumnDescriptor(StringTable.BeQ(), default(int?), null, false)
        }, null);

        private static IControlHost shippingColumn2 = new PathTextBinding(StringTable.Bwh(), StringTable.Bwp(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BwP(), default(int?), new ShippingInfo(), false),
            new ColumnDescriptor(StringTable.Bep(), default(int?), null, false)
        }, null);

        private static IControlHost shippingColumn3 = new PathTextBinding(StringTable.Bwh(), StringTable.BwQ(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BwP(), default(int?), new ShippingInfo(), false),
            new ColumnDescriptor(StringTable.Beq(), default(int?), null, false)
        }, null);

        /// <summary>
        /// shippingColumn4 and 5 use the Bwq leading string, as naturalColumn3 and 4 do.
        /// shippingColumn5 and naturalColumn4 share the second string BwS and both end at BvJ, one
        /// through the BwP segment and one directly.
        /// </summary>
        private static IControlHost shippingColumn4 = new PathTextBinding(StringTable.Bwq(), StringTable.BwR(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BwP(), default(int?), new ShippingInfo(), false),
            new ColumnDescriptor(StringTable.Bwr(), default(int?), null, false)
        }, null);

        private static IControlHost shippingColumn5 = new PathTextBinding(StringTable.Bwq(), StringTable.BwS(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BwP(), default(int?), new ShippingInfo(), false),
            new ColumnDescriptor(StringTable.BvJ(), default(int?), null, false)
        }, null);

        /// <summary>
        /// Every address path starts with BwT at index 0 and a ParentLink around a new RecordBase;
        /// these are the only descriptors with a non-null index. Columns 1, 3, 4 and 5 continue
        /// through Bwt with a new ExtendedRecord, and 3 to 5 also through BwV with a new
        /// AddressInfo. Address columns appear only in the legal arrays.
        /// </summary>
        private static IControlHost addressColumn1 = new PathTextBinding(StringTable.Mw(), StringTable.Bws(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BwT(), new int?(0), new ParentLink(new RecordBase()), false),
            new ColumnDescriptor(StringTable.Bwt(), default(int?), new ExtendedRecord(), false),
            new ColumnDescriptor(StringTable.TY(), default(int?), string.Empty, false)
        }, null);

        private static IControlHost addressColumn2 = new PathTextBinding(StringTable.Mw(), StringTable.BwU(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BwT(), new int?(0), new ParentLink(new RecordBase()), false),
            new ColumnDescriptor(StringTable.BvQ(), default(int?), string.Empty, false)
        }, null);

        private static IControlHost addressColumn3 = new PathTextBinding(StringTable.Mw(), StringTable.Bwu(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BwT(), new int?(0), new ParentLink(new RecordBase()), false),
            new ColumnDescriptor(StringTable.Bwt(), default(int?), new ExtendedRecord(), false),
            new ColumnDescriptor(StringTable.BwV(), default(int?), new AddressInfo(), false),
            new ColumnDescriptor(StringTable.ade(), default(int?), string.Empty, false)
        }, null);

        private static IControlHost addressColumn4 = new PathTextBinding(StringTable.Mw(), StringTable.Bwv(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BwT(), new int?(0), new ParentLink(new RecordBase()), false),
            new ColumnDescriptor(StringTable.Bwt(), default(int?), new ExtendedRecord(), false),
            new ColumnDescriptor(StringTable.BwV(), default(int?), new AddressInfo(), false),
            new ColumnDescriptor(StringTable.adE(), default(int?), string.Empty, false)
        }, null);

        private static IControlHost addressColumn5 = new PathTextBinding(StringTable.Mw(), StringTable.BwW(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.BwT(), new int?(0), new ParentLink(new RecordBase()), false),
            new ColumnDescriptor(StringTable.Bwt(), default(int?), new ExtendedRecord(), false),
            new ColumnDescriptor(StringTable.BwV(), default(int?), new AddressInfo(), false),
            new ColumnDescriptor(StringTable.Bvq(), default(int?), string.Empty, false)
        }, null);

        /// <summary>
        /// naturalColumn1 and detailsColumn3 use the same restriction settings: 10, true, and the F
        /// member of the shared instance.
        /// </summary>
        private static IControlHost naturalColumn1 = new PathTextBinding(StringTable.Bww(), StringTable.BwX(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.Ber(), default(int?), null, false)
        }, new TextRestriction(10, true, new ControlAction(TextRestriction.GetSharedInstance().F)));

        private static IControlHost naturalColumn2 = new PropertyColumn(StringTable.Bww(), StringTable.Bwx(), StringTable.BeR());

        /// <summary>
        /// Detail paths go through Bwy with a new ItemDetails, then name one member.
        /// detailsColumn3's last descriptor is the only one here whose fourth argument is true, and
        /// detailsColumn4 has no restriction.
        /// </summary>
        private static IControlHost detailsColumn1 = new PathTextBinding(StringTable.BCw(), StringTable.BwY(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.Bwy(), default(int?), new ItemDetails(), false),
            new ColumnDescriptor(StringTable.BwZ(), default(int?), null, false)
        }, new TextRestriction(default(int?), default(bool?), new ControlAction(TextRestriction.GetSharedInstance().J)));

        private static IControlHost detailsColumn2 = new PathTextBinding(StringTable.BCw(), StringTable.Bwz(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.Bwy(), default(int?), new ItemDetails(), false),
            new ColumnDescriptor(StringTable.BXA(), default(int?), null, false)
        }, new TextRestriction(default(int?), default(bool?), new ControlAction(TextRestriction.GetSharedInstance().j)));

        private static IControlHost detailsColumn3 = new PathTextBinding(StringTable.BCw(), StringTable.BXa(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.Bwy(), default(int?), new ItemDetails(), false),
            new ColumnDescriptor(StringTable.BXB(), default(int?), null, true)
        }, new TextRestriction(10, true, new ControlAction(TextRestriction.GetSharedInstance().F)));

        private static IControlHost detailsColumn4 = new PathTextBinding(StringTable.BCw(), StringTable.BXb(), new IRecordInfo[]
        {
            new ColumnDescriptor(StringTable.Bwy(), default(int?), new ItemDetails(), false),
            new ColumnDescriptor(StringTable.BXC(), default(int?), null, false)
        }, null);

        private static IControlHost naturalColumn3 = new PropertyColumn(StringTable.Bwq(), StringTable.BXc(), StringTable.Bvi());

        private static IControlHost naturalColumn4 = new PropertyColumn(StringTable.Bwq(), StringTable.BwS(), StringTable.BvJ());

        /// <summary>
        /// commonColumn comes right after the three required columns, so it sits at zero-based
        /// index 3 in every array.
        /// </summary>
        private static IControlHost commonColumn = new PropertyColumn(StringTable.ao(), StringTable.BXD(), StringTable.Beu());

        /// <summary>
        /// The arrays are declared after every column they list because static initializers run in
        /// textual order; above them they would hold nulls. This list has 28 entries: required,
        /// common, entry, general and multiline columns, the party columns, shipping 1 to 5 and
        /// address 1 to 5.
        /// </summary>
        private static IControlHost[] legalColumns = new IControlHost[]
        {
            legalRequiredColumn2,
            legalRequiredColumn1,
            legalRequiredColumn3,
            commonColumn,
            entryColumn1,
            entryColumn2,
            entryColumn3,
            entryColumn4,
            generalColumn,
            multilineColumn,
            partyColumn1,
            partyColumn2,
            partyColumn6,
            partyColumn7,
            partyColumn4,
            partyColumn5,
            partyColumn1,
            partyColumn3,
            shippingColumn1,
            shippingColumn2,
            shippingColumn3,
            shippingColumn4,
            shippingColumn5,
            addressColumn1,
            addressColumn2,
            addressColumn3,
            addressColumn4,
            addressColumn5
        };

        /// <summary>
        /// 20 entries: the natural required columns, the shared common, entry, general and
        /// multiline columns, partyColumn2, the natural and detail columns, and shippingColumn4
        /// last.
        /// </summary>
        private static IControlHost[] naturalColumns = new IControlHost[]
        {
            naturalRequiredColumn1,
            naturalRequiredColumn2,
            naturalRequiredColumn3,
            commonColumn,
            entryColumn1,
            entryColumn2,
            entryColumn3,
            entryColumn4,
            generalColumn,
            multilineColumn,
            partyColumn2,
            naturalColumn1,
            naturalColumn2,
            detailsColumn1,
            detailsColumn2,
            detailsColumn3,
            detailsColumn4,
            naturalColumn3,
            naturalColumn4,
            shippingColumn4
        };

        /// <summary>
        /// The legal list with the four value and four name wrappers inserted after commonColumn:
        /// 28 + 8 = 36 entries, otherwise in the same order.
        /// </summary>
        private static IControlHost[] extendedLegalColumns = new IControlHost[]
        {
            legalRequiredColumn2,
            legalRequiredColumn1,
            legalRequiredColumn3,
            commonColumn,
            valueColumn1,
            valueColumn2,
            valueColumn3,
            valueColumn4,
            nameColumn1,
            nameColumn2,
            nameColumn3,
            nameColumn4,
            entryColumn1,
            entryColumn2,
            entryColumn3,
            entryColumn4,
            generalColumn,
            multilineColumn,
            partyColumn1,
            partyColumn2,
            partyColumn6,
            partyColumn7,
            partyColumn4,
            partyColumn5,
            partyColumn1,
            partyColumn3,
            shippingColumn1,
            shippingColumn2,
            shippingColumn3,
            shippingColumn4,
            shippingColumn5,
            addressColumn1,
            addressColumn2,
            addressColumn3,
            addressColumn4,
            addressColumn5
        };

        /// <summary>
        /// The natural list extended the same way: 20 + 8 = 28 entries.
        /// </summary>
        private static IControlHost[] extendedNaturalColumns = new IControlHost[]
        {
            naturalRequiredColumn1,
            naturalRequiredColumn2,
            naturalRequiredColumn3,
            commonColumn,
            valueColumn1,
            valueColumn2,
            valueColumn3,
            valueColumn4,
            nameColumn1,
            nameColumn2,
            nameColumn3,
            nameColumn4,
            entryColumn1,
            entryColumn2,
            entryColumn3,
            entryColumn4,
            generalColumn,
            multilineColumn,
            partyColumn2,
            naturalColumn1,
            naturalColumn2,
            detailsColumn1,
            detailsColumn2,
            detailsColumn3,
            detailsColumn4,
            naturalColumn3,
            naturalColumn4,
            shippingColumn4
        };
    }
}
