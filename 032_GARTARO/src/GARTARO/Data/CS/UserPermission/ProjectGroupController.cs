using System;
using System.Data;
using GARTARO.Domain;
using log4net;
using DataAccess;


/// <summary>
/// Работа с правами доступа на проекте
/// </summary>
namespace GARTARO.Data.CS.UserPermission
{ 
    /// <summary>
    /// Process-wide singleton; Init must run before ProjectGroup or GetDefaultProjectGroup use the
    /// stored connection.
    /// </summary>
    public class ProjectGroupController {
        private static ProjectGroupController _instance;
        
        private Guid _manProcId;
        private IDbConnection _conn;
        private ProjectGroup _projGroup;
        
        private static readonly ILog _log = LogManager.GetLogger(typeof(ProjectGroupController));

        // Id группы процедуры автоматического распределения LORDATEC
        private const int PAU_PROJECT_GROUP_ID = 1;

        // внутренний конструктор Singleton
        private ProjectGroupController()
        { }
        
        public ProjectGroup ProjectGroup
        {
            get
            {
                // Lazily loads the group; after a null result each access queries again.
                if (null == _projGroup)
                {
                    _projGroup = GetByManProcId(_manProcId);
                }
                return _projGroup;
            }
        }
        
        public static ProjectGroupController Instance
        {
            get
            {
                // Lazy creation without locking, so it is meant for single-threaded use.
                if (null == _instance)
                {
                    _instance = new ProjectGroupController();
                }
                return _instance;
            }
        }

        /// <summary>
        /// Инициализация контроллера групп проекта по ID менеджерской процедуры
        /// </summary>
        /// <param name="conn">Объект соединения с базой данных</param>
        /// <param name="manProcId">ID менеджерской процедуры</param>
        public void Init(IDbConnection conn, Guid manProcId)
        {
            this._conn = conn;
            this._manProcId = manProcId;
            // Loads the group immediately, so an empty procedure id fails here rather than on
            // first access.
            this._projGroup = GetByManProcId(this._manProcId);
        }

        /// <summary>
        /// Получить группу проекта по ID менеджерской процедуры
        /// </summary>
        /// <param name="manProcId">ID менеджерской процедуры</param>
        /// <param name="conn">Объект соединения с базой данных</param>
        /// <returns>Группа проекта, null, если для менеджерской процедуры проставлена неизвестная группа</returns>
        public ProjectGroup GetByManProcId(Guid manProcId, IDbConnection conn = null)
        {
            if (manProcId == Guid.Empty)
            {
                // An empty Guid counts as a missing id.
                throw new ArgumentNullException("manProcId", "Не указан идентификатор процедуры");
            }
            // Falls back to the connection stored by Init when none is passed.
            ProjectGroupService pud = new ProjectGroupService(conn ?? this._conn);

            return pud.GetProjectGroupByProcedure(manProcId);
        }

        public ProjectGroup GetDefaultProjectGroup()
        {
            ProjectGroupService pud = new ProjectGroupService(this._conn);
            return pud.GetProjectGroupById(PAU_PROJECT_GROUP_ID);
        }
    }
}
