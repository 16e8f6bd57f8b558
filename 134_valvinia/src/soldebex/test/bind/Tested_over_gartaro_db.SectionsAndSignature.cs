/*
 * Lists the Assembly rows of a procedure as id/text entries, and returns a manager's stored
 * signature image as a base64 PNG file record with its MD5 sum. Both methods read through
 * c.execute_query. GetSignature also records a Sign mark on _functionMarker before it queries.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using valvinia.db;
using valvinia.mod.bind_gartaro;
using valvinia.mod.soldebex.bind_gartaro;
using IМетоды = valvinia.mod.soldebex.bind_gartaro.IМетоды;
using torlavan.models;

namespace valvinia.soldebex.test.bind
{
    public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IГенератор_документов, IDisposable
    {
        public virtual Advertisement Sections(string procedure_id, string announcement_type, string query)
        {
            // Only announcement type "2" yields entries. Any other value, including null, gets an
            // empty results list rather than an error.
            if (announcement_type == "2")
            {
                // Guid.Parse throws on a malformed procedure_id, so a bad id fails loudly instead
                // of matching no rows.
                var manproc_id = Guid.Parse(procedure_id);
                var rows_data = c.execute_query(@"
                    select
                        assembly_id,
                        assembly_reg_begin,
                        is_absentee,
                        is_repeated
                    from
                        Assembly
                    where
                        manproc_id = @manproc_id
                        and (type = 0 or type = 1)
                    order by
                        assembly_reg_begin 
                    ;", new { manproc_id });
                // Rows keep the query's order by registration start. Each label comes from
                // GetAssemblyName using that start time plus the absentee and repeated flags.
                return new Advertisement
                {
                    results = rows_data.Select(r => new AdvertisementData
                    {
                        id = r.assembly_id.ToString(),
                        text = GetAssemblyName(r.assembly_reg_begin, r.is_absentee, r.is_repeated),
                    }).ToList()
                };
            }
            else
            {
                return new Advertisement { results = new List<AdvertisementData>() };
            }
        }

        public Signature GetSignature(string ИНН)
        {
            _functionMarker.Mark(MarkType.Sign);

            var rows_manager = c.execute_query(
            @"
            select
                sign_image
            from
                Manager
            where
                inn = @inn
            ;", new { inn = ИНН });
            // Exactly one Manager row per INN is required. Zero or several rows throw, and the
            // message reports the count found.
            if (1 != rows_manager.Count)
            {
                throw new Exception($"found {rows_manager.Count} Manager rows for inn={ИНН}");
            }
            var sign_image = (byte[])rows_manager[0].sign_image;
            // A manager whose sign_image is null gives ok = false instead of an exception.
            if (sign_image == null)
            {
                return new Signature { ok = false };
            }
            return new Signature
            {
                ok = true,
                file_info = new FileInfo
                {
                    filename = "signature.png",
                    md5sum = GetMD5HashFromBytes(sign_image),
                    body = Convert.ToBase64String(sign_image),
                },
            };
        }
    }
}
