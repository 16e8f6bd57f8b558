/*
 * Converts typed UserDS rows into User objects and builds the UserList column list used by
 * UserDao's SELECT and INSERT statements.
 */
using System.Text;
using OBVEVO.Data;
using GARTARO.Domain;

namespace DebtorAccounts
{
	static class UserMapping
	{
		/// <summary>
		/// A NULL manager_id becomes Guid.Empty, the same value that UserDao.InsertUser treats as
		/// having no manager.
		/// </summary>
		public static User ToUser(this UserDS.UserRow dar)
		{
			return new User
			       	{
			       		Id = dar.user_id,
			       		Login = dar.login,
			       		Password = dar.password,
			       		FullName = dar.fullname,
			       		Position = dar.position,
			       		ManagerId = (dar.Ismanager_idNull() ? System.Guid.Empty : dar.manager_id),
			       		Email = dar.email,
			       		AccessLevel = dar.accesslevel,
			       		NotifyAboutTask = dar.notify_about_task
			       	};
		}

		/// <summary>
		/// isProgress picks bare names when true and bracketed names otherwise, and isManager set
		/// to true drops manager_id. For example, (true, true) gives "user_id, login, password,
		/// fullname, accesslevel, position, email, notify_about_task".
		/// </summary>
		public static string BuildColumnList(bool isProgress, bool isManager = false)
		{
			var sbCommand = new StringBuilder();

			if (isProgress)
			{
				sbCommand.Append("user_id, ");
				if (!isManager)
				{
					sbCommand.Append("manager_id, ");
				}
				sbCommand.Append("login, ");
				sbCommand.Append("password, ");
				sbCommand.Append("fullname, ");
				sbCommand.Append("accesslevel, ");
				sbCommand.Append("position, ");
				sbCommand.Append("email, ");
				sbCommand.Append("notify_about_task");
			}
			else
			{
				sbCommand.Append("[user_id], ");
				if (!isManager)
				{
					sbCommand.Append("[manager_id], ");
				}
				sbCommand.Append("[login], ");
				sbCommand.Append("[password], ");
				sbCommand.Append("[fullname], ");
				sbCommand.Append("[accesslevel], ");
				sbCommand.Append("[position], ");
				sbCommand.Append("[email], ");
				sbCommand.Append("[notify_about_task]");
			}

			return sbCommand.ToString();
		}

	}
}
