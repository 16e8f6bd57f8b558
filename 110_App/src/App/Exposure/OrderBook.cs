/*
 * Keeps lists of meeting records and shipments that hide same-named base members, and yields the
 * non-empty strings taken from each meeting record's member.
 */
using System.Collections.Generic;
using System.Linq;
using App.Messages;

namespace App.Exposure
{
	public  class OrderBook : VotingRecord
	{
		/// <summary>
		/// Персоны
		/// </summary>
		private IList<MeetingRecord> meetingRecords;

		/// <summary>
		/// Реквизиты легитимности представления интересов
		/// </summary>
		private IList<Shipment> shipments;
		#region Accessors

		public new IList<MeetingRecord> Ordinal
		{
			get { return this.meetingRecords; }
			set { this.meetingRecords = value; }
		}

		public new IList<Shipment> VoteIndices
		{
			get { return this.shipments; }
			set { this.shipments = value; }
		}

		#endregion

		/// <summary>
		/// Declared with new, so a call through a VotingRecord-typed reference reaches the base
		/// method; the query is lazy, so it reads Ordinal when enumerated, not when called.
		/// </summary>
		public new IEnumerable<string> ClaimIds()
		{
			if (this.Ordinal == null || !this.Ordinal.Any())
			{
				return Enumerable.Empty<string>();
			}
			return this.Ordinal.Select(record => record.Member.j()).Where(name => !string.IsNullOrEmpty(name));
		}

		public OrderBook()
		{
			this.Ordinal = new List<MeetingRecord>();
			this.VoteIndices = new List<Shipment>();
		}
	}
}
