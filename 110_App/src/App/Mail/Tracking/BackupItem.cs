/*
 * Plain data holder for one backup entry: an on/off flag, title, path, label and identifier.
 */
using System;

namespace App.Mail.Tracking
{
	public class BackupItem
	{
		public bool Enabled { get; set; }

		public string Title { get; set; }

		public string Path { get; set; }

		public string Label { get; set; }

		public Guid Id { get; set; }
	}
}
