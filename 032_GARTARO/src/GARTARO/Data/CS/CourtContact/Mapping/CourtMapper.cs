/*
 * Converts two kinds of source records, a typed dataset court row and an Арбитражный_суд row, into
 * the shared Court model through two extension overloads named Map. The two overloads fill
 * different subsets of Court and treat nulls differently.
 */
using GARTARO.Data.CS.CourtContact.Model;
using System;


namespace GARTARO.Data.CS.CourtContact.Mapping
{
    public static class CourtMapper
    {
        /// <summary>
        /// ShortName, OGRN, KPP and NumberPrefix are not copied here, so they stay null. A null
        /// revision column becomes 0, so the non-nullable Revision always gets a value.
        /// </summary>
        public static Court Map(this GARTARO.Data.CS.CourtContact.Dataset.CourtDS.CourtRow row)
        {
            return new Court()
            {
                Id = row.court_id,
                Name = row.name,
                INN = row.inn,
                PostIndex = row.post_index,
                Region = row.region1,
                City = row.city,
                Address = row.a_address,
                Revision = row.IsrevisionNull() ? 0 : row.revision
            };
        }

        /// <summary>
        /// Id is not set, so it stays Guid.Empty. Every string is null-coalesced to empty, and Name
        /// falls back to ShortName: with Name null and ShortName "X", Name becomes "X".
        /// </summary>
        public static Court Map(this gartaro.valvinia.rras.Арбитражный_суд row)
        {
            return new Court()
            {
                ShortName = row.ShortName ?? String.Empty,
                Name = row.Name ?? row.ShortName ?? String.Empty,
                INN = row.INN ?? String.Empty,
                OGRN = row.OGRN ?? String.Empty,
                KPP = row.KPP ?? String.Empty,
                PostIndex = row.post_index ?? String.Empty,
                Region = row.region ?? String.Empty,
                City = row.city ?? String.Empty,
                Address = row.a_address ?? String.Empty,
                NumberPrefix = row.NumberPrefix ?? String.Empty,
                Revision = row.Revision
            };
        }
    }
}
