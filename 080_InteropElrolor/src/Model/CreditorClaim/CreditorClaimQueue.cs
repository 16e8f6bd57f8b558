namespace Interop.Elrolor.Model.CreditorClaim
{
    /// <summary>
    /// The register queues the claim notices treat apart, under the numbers CreditorRegistry.queue
    /// and CreditorClaimInfo.Queue hold: the claims satisfied after the register (41 to 44, all
    /// sent as 41) and the register of the building participants (100).
    /// </summary>
    public enum CreditorClaimQueue
    {
        Temporary = 41,
        Trade = 42,
        Current = 43,
        Current2 = 44,
        Building_Debtor = 100
    }
}
