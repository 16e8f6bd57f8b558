/*
 * Bank-statement part of the backend, covering several kinds of operation. It can delete
 * statements one at a time, all of them, those with errors or processed ones. It also downloads,
 * lists for the grid, processes and marks statements, stores requests and fetches a statement. A
 * settable callback carries out modal accounting of a statement against a chosen bank account and
 * returns its result.
 */
using valvinia.bend;
using System;

namespace valvinia.rmyf.bextract
{
    public interface IBackend
    {
        Response bextract_delete(Args args);
        Response bextract_delete_all();
        Response bextract_delete_errors();
        Response bextract_delete_processed();
        Response bextract_download(Args args);
        valvinia.bend.jqgrid.Response bextract_jqgrid(valvinia.bend.jqgrid.Args parameters);
        process.Response bextract_process(Args args);
        Response bextract_processed(Args args);
        Response bextract_unprocessed(Args args);
        Response bextract_store_request(store.Req req);

        object bextract_to_process();
        @get.Response bextract_get(Args args);
        Func<mod.rmyf.select2.baccount.Item, string, string, string, mod.rmyf.Результат_учёта_банковской_выписки> модальный_учёт_банковской_выписки { set; }
    }
}
