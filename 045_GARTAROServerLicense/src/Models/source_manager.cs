namespace GARTARO.ServerLicense.Models
{
    /// <summary>
    /// Key and User keep the implicit values 0 and 1.
    /// </summary>
    public enum source_manager
    {
        Key,
        User,
        // r3h: the managers' source that the manager-search form sends with a new manager (132 names it
        // ama_pro_licenses, 140 GALRIRIX_MAIN); its value is not in the sources.
        ama_pro_licenses,
    }
}
