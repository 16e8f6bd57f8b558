/*
 * Converts between the typed dataset row for a building and the Building model in both directions,
 * as extension methods. Reading builds a new Building and turns a null author column into a null
 * Guid. Writing fills a row the caller supplies and returns that same row, so calls can be
 * chained.
 */
using OBVEVO.Data;
using GARTARO.Data.CS.BuildingDeveloper.Model;

namespace GARTARO.Data.CS.BuildingDeveloper.Mapping
{
    public static class BuildingMapper
    {
        public static Building Map(this BuildingDS.BuildingRow row) => new Building
        {
            Id = row.building_id,
            ManProcId = row.manproc_id,
            Number = row.number,
            Name = row.name,
            PostIndex = row.post_index,
            Province = row.province,
            City = row.city,
            Address = row.address,
            Author = row.IsauthorNull() ? null : (System.Guid?)row.author,
            Sum = row.building_sum,
            Rest = row.building_rest
        };

        public static BuildingDS.BuildingRow Map(this Building building, BuildingDS.BuildingRow row)
        {
            row.building_id = building.Id;
            row.manproc_id = building.ManProcId;
            row.number = building.Number;
            row.name = building.Name;
            row.post_index = building.PostIndex;
            row.province = building.Province;
            row.city = building.City;
            row.address = building.Address;
            row.building_sum = building.Sum;
            row.building_rest = building.Rest;
            // When Author has no value, the author column is not touched, so a reused row keeps
            // whatever author it already held.
            if (building.Author.HasValue) row.author = building.Author.Value;
            return row;
        }
    }
}
