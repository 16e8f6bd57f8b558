/*
 * Decides whether the current Windows user may write to or read a file by walking the file's
 * access rules. A rule counts when it holds the whole Write or Read right set and names the user
 * or one of the user's groups; it then records an allow or a deny. Each answer is true only when
 * at least one allow was seen and no deny was. Both checks use AppliesToCurrentUser for the
 * identity match.
 */
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;

namespace App.Quarters
{
	public class FileAccessChecker
	{
		public static bool HasWriteAccess(string filePath)
		{
			bool writeAllow = false;
			bool writeDeny = false;

			// Rules for the current user and its groups are considered, explicit and inherited alike.
			FileSecurity accessControlList = File.GetAccessControl(filePath);

			if (accessControlList == null)
				return false;

			// Rules come back as SecurityIdentifier values, so they compare directly with the SIDs
			// in WindowsIdentity.User and Groups.
			AuthorizationRuleCollection accessRules = accessControlList.GetAccessRules(true, true, typeof(SecurityIdentifier));

			if (accessRules == null)
				return false;

			foreach (FileSystemAccessRule rule in accessRules)
			{
				// A rule counts only if it holds every bit of FileSystemRights.Write; a rule
				// granting part of that set, such as AppendData alone, is skipped.
				if ((FileSystemRights.Write & rule.FileSystemRights) != FileSystemRights.Write)
					continue;

				if (!AppliesToCurrentUser(rule))
					continue;

				if (rule.AccessControlType == AccessControlType.Allow)
					writeAllow = true;
				else if (rule.AccessControlType == AccessControlType.Deny)
					writeDeny = true;
			}

			// A deny wins: one matching deny rule makes the result false even when allow rules
			// also match.
			return writeAllow && !writeDeny;
		}

		public static bool HasReadAccess(string filePath)
		{
			bool readAllow = false;

			bool readDeny = false;

			FileSecurity accessControlList = File.GetAccessControl(filePath);

			if (accessControlList == null)
				return false;

			AuthorizationRuleCollection accessRules = accessControlList.GetAccessRules(true, true, typeof (SecurityIdentifier));

			if (accessRules == null)
				return false;

			foreach (FileSystemAccessRule rule in accessRules)
			{
				if ((FileSystemRights.Read & rule.FileSystemRights) != FileSystemRights.Read)
					continue;

				if (!AppliesToCurrentUser(rule))
					continue;

				if (rule.AccessControlType == AccessControlType.Allow)
					readAllow = true;
				else if (rule.AccessControlType == AccessControlType.Deny)
					readDeny = true;
			}

			return readAllow && !readDeny;
		}

		/// <summary>
		/// Opens and disposes the current identity on each call, so this runs once for each rule
		/// that passes the rights test.
		/// </summary>
		private static bool AppliesToCurrentUser(FileSystemAccessRule rule)
		{
			using (WindowsIdentity identity = WindowsIdentity.GetCurrent())
			{
				return rule.IdentityReference.Equals(identity.User)
					|| (identity.Groups != null && identity.Groups.Contains(rule.IdentityReference));
			}
		}
	}
}
