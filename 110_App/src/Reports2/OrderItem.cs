/*
 * Holds one order item, the element type of Order.Items, as settable properties over private
 * fields. A new item has Guid.Empty ids, a Price of 0, DateTime.MinValue for CreatedOn and a null
 * CouponId.
 */
namespace Reports2
{
    using System;

    internal class OrderItem
    {
        private Guid _id;
        private Guid _productId;
        private decimal _price;
        private DateTime _createdOn;
        private Guid? _couponId;

        public Guid Id
        {
            get => this._id;
            set => this._id = value;
        }

        public Guid ProductId
        {
            get => this._productId;
            set => this._productId = value;
        }

        public decimal Price
        {
            get => this._price;
            set => this._price = value;
        }

        public DateTime CreatedOn
        {
            get => this._createdOn;
            set => this._createdOn = value;
        }

        public Guid? CouponId
        {
            get => this._couponId;
            set => this._couponId = value;
        }
    }
}
