namespace GARTARO.ServerLicense.Models
{
    /// <summary>
    /// Key and User keep the implicit values 0 and 1.
    /// </summary>
    public enum source_manager
    {
        Key,
        User,
        // The source the manager-search form sends with a new manager.
        ama_pro_licenses,
    }
}
