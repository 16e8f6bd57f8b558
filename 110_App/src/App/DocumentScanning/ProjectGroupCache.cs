/*
 * Keeps one process-wide holder of the current project group. Load stores the connection and group
 * id and fetches the group, and GetProjectGroup returns the cached group, fetching again only when
 * none is held. Calling GetProjectGroup before Load reaches Fetch with Guid.Empty, which throws
 * ArgumentNullException.
 */
using GARTARO.Domain;
using System;
using System.Windows.Forms;
using log4net;
using AmaCore;
using Dialogs;
using App.Resources;

namespace App.DocumentScanning
{
	/// <summary>
	/// Хранит текущую проектную группу
	/// </summary>
	public class ProjectGroupCache
	{
		private static ProjectGroupCache instance;

		/// <summary>
		/// лог
		/// </summary>
		private static readonly ILog log = LogManager.GetLogger(typeof(ProjectGroupCache));

		private System.Guid projectGroupId;
		private System.Data.IDbConnection connection;
		private ProjectGroup projectGroup;

		private readonly int rootAccessLevel = 1;

		/// <summary>
		/// Конструктор
		/// </summary>
		private ProjectGroupCache() {}

		public ProjectGroup GetProjectGroup()
        {
			if (projectGroup == null) 
			{
				projectGroup = Fetch(projectGroupId);
			}

			return projectGroup;
		}

		public static ProjectGroupCache GetInstance()
		{
			if (instance == null)
				instance = new ProjectGroupCache();
			return instance;
		}

		public void Load(System.Data.IDbConnection conn, System.Guid groupId)
		{
			connection = conn;
			projectGroupId = groupId;

			projectGroup = Fetch(projectGroupId);
		}

		/// <summary>
		/// The optional connection replaces the one stored by Load, for this call only.
		/// </summary>
		public ProjectGroup Fetch(Guid id, System.Data.IDbConnection conn = null)
		{
			if (id == Guid.Empty)
			{
				throw new ArgumentNullException(StringTable.CJP(), StringTable.CJp());
			}

			ProjectGroupService service = new ProjectGroupService(conn ?? connection);
			return service.GetGroup(id);
		}

		public ProjectGroup FetchRoot()
		{
			ProjectGroupService service = new ProjectGroupService(connection);
			// The root group is looked up by the fixed value 1.
			return service.GetGroupById(rootAccessLevel);
		}

	}
}
