using System;

namespace GARTARO.Data.CS.ImportBankAccount.Validation
{
    /// <summary>
    /// What the check of an imported account found; an account can have several problems at once.
    /// </summary>
    [Flags]
    public enum ValidationStatus
    {
        None = 0,
        Valid = 1,
        AccountNumberNotValid = 2,
        BankNotFound = 4,
        AccountAddedEarly = 8,
        StatusNotKnown = 16,
        CloseDateIsMissing = 32
    }
}
