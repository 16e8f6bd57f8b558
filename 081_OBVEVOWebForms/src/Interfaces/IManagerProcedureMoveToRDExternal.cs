/*
 * Declares two parameterless void operations that any implementing class must provide.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IManagerProcedureMoveToRDExternal
    {
        void AlertManProcMoveAgreement();

        void OpenInstructionURL();
    }
}
