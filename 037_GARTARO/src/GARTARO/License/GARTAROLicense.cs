/*
 * Declares a contract for obtaining a license and the codes a license check reports.
 */
using System.Management;
using System.Net.NetworkInformation;

namespace GARTARO.License
{
    #region Public interfaces and enumerations

    public interface ILicenseReader
    {
        License ReadLicense();
    }

    /// <summary>
    /// None is zero, so a default value means no error; the rest number upward from one in declared
    /// order.
    /// </summary>
    public enum ValidationErrorTypes
    {
        None = 0,
        Blocked,
        PCNameNotEqual,
        MACNotEqual,
        ProcessorIdNotEqual,
        UniqueDriveIdNotEqual,
        ComputerDateFaked,
        LicenseExpired,
        TrialExpired,
        SubscriptionExpired
    }

    #endregion
}
