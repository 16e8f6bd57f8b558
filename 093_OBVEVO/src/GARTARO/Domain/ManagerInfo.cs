/*
 * Plain data holder for a manager's Guid, name parts, INN, ElrolorRegNum and the RsitLogin and
 * RsitPassword pair; it does no validation.
 */
using System;

namespace GARTARO.Domain
{
	public class ManagerInfo
	{
		public Guid Id { get; set; }

		public string FirstName { get; set; }

		public string LastName { get; set; }

		public string MiddleName { get; set; }

		public string INN { get; set; }

		public string ElrolorRegNum { get; set; }

		public string RsitLogin { get; set; }

		public string RsitPassword { get; set; }
	}
}
