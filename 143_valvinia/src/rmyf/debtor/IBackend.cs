/*
 * Debtor part of the backend, covering select2 lookup and the currently selected debtor.
 */
using valvinia.bend;

namespace valvinia.rmyf.debtor
{
    public interface IBackend
    {
        valvinia.bend.select2.Response debtor_select2(valvinia.bend.select2.Args args);
        valvinia.bend.select2.Item debtor_selected();
    }
}
