namespace GARTARO.Data.CS.UserPermission.PermissionEnum
{
    /// <summary>
    /// The access level (Role.access_level: 1 superuser … 5 no access) a user needs at least in a work group for an
    /// operation; UserPermissionController.GetAvailableProjectGroup offers the groups where he holds it.
    /// </summary>
    public enum PermissionType
    {
        /// <summary>Registering a procedure is open to employees and above (096 CreateNewManagerProcedureCommandRule).</summary>
        InitProcedure = 3
    }
}
