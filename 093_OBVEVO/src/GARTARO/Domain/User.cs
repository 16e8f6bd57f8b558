/*
 * Data holder for an account with login details, contact data, an AccessLevel and per-group roles;
 * UserRoles has no initializer and is null until assigned.
 */
using System;
using System.Collections.Generic;

namespace GARTARO.Domain
{
	public class User
	{
		public Guid Id { get; set; }
		public Guid ManagerId { get; set; }
		public string Login { get; set; }
		public string Password { get; set; }
		public string FullName { get; set; }
		public string Position { get; set; }
		public string Email { get; set; }
		public bool NotifyAboutTask { get; set; }
		public int AccessLevel { get; set; }
		public IList<ProjectGroupUserRole> UserRoles { get; set; }
	}
}
