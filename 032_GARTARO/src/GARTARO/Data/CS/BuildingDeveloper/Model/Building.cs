/*
 * A data contract for a building record, mapping its properties to snake_case member names; the
 * mass repayment rows use only Id and Name.
 */
using System;
using System.Runtime.Serialization;


namespace GARTARO.Data.CS.BuildingDeveloper.Model
{
	[DataContract]
	public class Building
	{
		/// <summary>
		/// IsRequired makes DataContractSerializer throw when building_id, manproc_id, number or
		/// name is missing from the input.
		/// </summary>
		[DataMember(Name = "building_id", IsRequired = true)]
		public Guid Id { get; set; }

		[DataMember(Name = "manproc_id", IsRequired = true)]
		public Guid ManProcId { get; set; }

		[DataMember(Name = "number", IsRequired = true)]
		public int Number { get; set; }

		[DataMember(Name = "name", IsRequired = true)]
		public string Name { get; set; }

		[DataMember(Name = "post_index")]
		public string PostIndex { get; set; }

		[DataMember(Name = "province")]
		public string Province { get; set; }

		[DataMember(Name = "city")]
		public string City { get; set; }

		[DataMember(Name = "address")]
		public string Address { get; set; }

		/// <summary>
		/// Author is nullable, so a building can carry no author value.
		/// </summary>
		[DataMember(Name = "author")]
		public Guid? Author { get; set; }

		[DataMember(Name = "building_sum")]
		public decimal Sum { get; set; }

		[DataMember(Name = "building_rest")]
		public decimal Rest { get; set; }
	}
}
