/*
 * Two-state switch in which Off is 0 and On is 1.
 */
namespace DebtorProcedures
{
    public enum Toggle
    {
        Off = 0,
        On = 1,
    }
}
