namespace Api
{
    /// <summary>
    /// Codes of FormatRegistry.
    /// Undefined is the code for a name that matches nothing; ApparatusManager also stands for
    /// "no special type" in DetectSpecialManagerType.
    /// </summary>
    public enum AMAManagerType
    {
        Undefined = 0,
        ApparatusManager,
        ArbitManager,
        CreditorManager,
        ManagerSro,
        TemporaryManager,
        ExecutiveManager,
        FinancialManager,
        Imprisoned,
        AROLiquidators,
        KLManagerInspection,
        KLManagerOperationalControl,
        KLManagerAccreditation,
        AROLiquidatorsSO,
        AROLiquidatorsSU
    }
}
