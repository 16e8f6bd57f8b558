using System;

namespace App.Messages
{
	/// <summary>
	/// Реквизиты легитимности представления интересов
	/// </summary>
	public  class Shipment
	{
		/// <summary>
		/// ИД документа-титульного основания
		/// </summary>
		private int parcelCount;

		/// <summary>
		/// Вид.
		/// </summary>
		private int boxCount;

		/// <summary>
		/// The nullable dates and Cost use null to mean "not set". The int fields default to 0, so
		/// an unset count or rank cannot be told apart from a real zero.
		/// </summary>
		private DateTime? shippedAt;

		/// <summary>
		/// ДатаДок
		/// </summary>
		private DateTime? deliveredAt;

		/// <summary>
		/// Лимит полномочий
		/// </summary>
		private decimal? cost;

		/// <summary>
		/// УИДДокТитОсн
		/// </summary>
		private string carrier;

		/// <summary>
		/// ид контрагента для данной привязки
		/// </summary>
		private int rank;
		#region Accessors

		/// <summary>
		/// Plain storage with no range checks, so negative counts are accepted as given.
		/// </summary>
		public int ParcelCount
		{
			get { return this.parcelCount; }
			set { this.parcelCount = value; }
		}

		public int BoxCount
		{
			get { return this.boxCount; }
			set { this.boxCount = value; }
		}

		public DateTime? ShippedAt
		{
			get { return this.shippedAt; }
			set { this.shippedAt = value; }
		}

		public DateTime? DeliveredAt
		{
			get { return this.deliveredAt; }
			set { this.deliveredAt = value; }
		}

		public decimal? Cost
		{
			get { return this.cost; }
			set { this.cost = value; }
		}

		/// <summary>
		/// Carrier may be null; nothing here checks or normalises it.
		/// </summary>
		public string Carrier
		{
			get { return this.carrier; }
			set { this.carrier = value; }
		}

		public int Rank
		{
			get { return this.rank; }
			set { this.rank = value; }
		}

		#endregion
	}
}
