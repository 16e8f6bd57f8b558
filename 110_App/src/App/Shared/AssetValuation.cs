/*
 * Plain data holder for one valuation line: title, value, cost, price, tax, total and discount as
 * doubles, a Guid token, paid, approved and archived flags and a comment.
 */
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace App.Shared
{
    public class AssetValuation
    {
        public string Title { get; set; }
        public double Value { get; set; }
        public double Cost { get; set; }
        public double Price { get; set; }
        public double Tax { get; set; }
        public double Total { get; set; }
        public double Discount { get; set; }
        public Guid Token { get; set; }
        public bool IsPaid { get; set; }
        public bool IsApproved { get; set; }
        public bool IsArchived { get; set; }
        public string Comment { get; set; }
    }
}
