/*
 * Writes a request item as an outgoing sign_response package. Sign_response.json and a manifest
 * listing its SHA-256 are written into a temporary directory, which is then moved into the out
 * directory. The move comes last, so the out directory only receives a package whose files are all
 * written.
 */
using valvinia.evrono.Models;
using Newtonsoft.Json;
using System;
using System.IO;

namespace valvinia.evrono.Classes.Services
{
    public static class SignResponseWriter
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(SignResponseWriter));

        public static void Write(SignRequestItem item)
        {
            // The dashless guid_ticket names both directories and goes into the manifest. It must
            // be non-null, because Replace runs before the try.
            var guid = item.guid_ticket.Replace("-", "");
            var tmpDir = Folder.GetOutTmpDirectory(guid);
            Directory.CreateDirectory(tmpDir);
            try
            {
                var json = JsonConvert.SerializeObject(item, Formatting.Indented);
                var requestFile = Path.Combine(tmpDir, "sign_response.json");
                File.WriteAllText(requestFile, json);
                var manifest = new
                {
                    type = "sign_response",
                    guid,
                    date = DateTime.Now,
                    file = new[]
                    {
                        new
                        {
                            name = "sign_response.json",
                            sha256 = jalrotra.ext.crypto.hash_sha256(requestFile)
                        }
                    }
                };
                var manifestJson = JsonConvert.SerializeObject(manifest, Formatting.Indented);
                File.WriteAllText(Path.Combine(tmpDir, "manifest.json"), manifestJson);
                Folder.SafeMoveFolder(tmpDir, Folder.GetOutDirectory(guid));
                log.Debug($"SignResponse записан: guid={guid}, id_request={item.id_request}");
            }
            catch (Exception ex)
            {
                log.Error($"Ошибка записи SignResponse id_request={item.id_request}", ex);
                // Cleanup failures are swallowed, so the exception rethrown to the caller is the
                // original one.
                try
                {
                    if (Directory.Exists(tmpDir))
                    {
                        Directory.Delete(tmpDir, true);
                    }
                }
                catch
                {
                }
                throw;
            }
        }
    }
}
