/*
 * Synchronization calls with the statement service, covering pending work, ordering, updating a
 * statement and marking it as got.
 */
using valvinia.bend;
using valvinia.brilevan;

namespace valvinia.rmyf.sync
{
    public interface IBackend
    {
        todo.Response sync_todo();
        order.Response sync_order();
        update.Response sync_update(valvinia.rmyf.bextract.Args args);
        Response sync_got(valvinia.rmyf.bextract.Args args);
    }
}
