/*
 * Contract that records a MarkType; several values share names with IМетоды methods.
 */
namespace valvinia.mod.welrinix.bind_gartaro
{
    public interface IFunctionMarker
    {
        void Mark(MarkType markType);
    }
    /// <summary>
    /// Values are implicit, SignError being 0, so reordering them changes their numbers.
    /// </summary>
    public enum MarkType
    {
        SignError, 
        DoSigning,
        GetCertificateList,
        SaveToFileStorage,
        GetManagerInfo,
        GetProcedureInfo,
        OpenParticipantAccount,
        OpenUnknownLink,
    }
}
