namespace GARTARO.ServerLicense.Models
{
    /// <summary>
    /// Its members keep the implicit values 0 and 1.
    /// </summary>
    public enum source_manager
    {
        Key,
        User,
    }
}
