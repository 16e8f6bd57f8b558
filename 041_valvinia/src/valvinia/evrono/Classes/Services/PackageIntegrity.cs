/*
 * Checks a package directory against its manifest.json and reports the outcome in a Result. Check
 * reads and deserializes the manifest, then passes each listed entry to CheckFile, which tests
 * that the file exists and that its SHA-256 matches. It then runs CheckUnexpectedFiles, which
 * warns about top-level files the manifest does not list. Files named inside listed zip archives
 * are not reported, because CollectArchiveEntries gathers their names first. Problems decide Ok,
 * while warnings are only informational.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using jalrotra.ext;
using valvinia.evrono.Models;
using Newtonsoft.Json;

namespace valvinia.evrono.Classes.Services
{
    /// <summary>
    /// Проверяет состав пакета по manifest.json — наличие всех объявленных в нём файлов и их контрольные суммы.
    /// </summary>
    public static class PackageIntegrity
    {
        /// <summary>
        /// Used both to locate the manifest and to leave the manifest out of the unexpected-file
        /// warnings.
        /// </summary>
        private const string MANIFEST_FILE = "manifest.json";

        /// <summary>Итог проверки пакета.</summary>
        public class Result
        {
            /// <summary>True — все объявленные файлы есть и контрольные суммы совпали.</summary>
            public bool Ok { get; set; }

            /// <summary>Нарушения, из-за которых пакет не прошёл проверку.</summary>
            public List<string> Problems { get; private set; }

            /// <summary>Замечания, не влияющие на итог проверки.</summary>
            public List<string> Warnings { get; private set; }

            /// <summary>
            /// Both lists are created here, so the checks can add to them without null tests; Ok
            /// starts as false.
            /// </summary>
            public Result()
            {
                Problems = new List<string>();
                Warnings = new List<string>();
            }
        }

        /// <summary>Проверяет пакет по каталогу его размещения.</summary>
        public static Result Check(string packageDir)
        {
            // Every early return below leaves Ok at its default false, so a missing or unreadable
            // manifest fails the check.
            var result = new Result();

            string manifestPath = Path.Combine(packageDir, MANIFEST_FILE);
            if (!File.Exists(manifestPath))
            {
                result.Problems.Add("manifest.json не найден");
                return result;
            }

            PackageManifest manifest;
            try
            {
                manifest = JsonConvert.DeserializeObject<PackageManifest>(File.ReadAllText(manifestPath));
            }
            catch (Exception e)
            {
                result.Problems.Add("не удалось прочитать manifest.json: " + e.Message);
                return result;
            }

            // A manifest that deserializes to null, or has no file list, passes with a warning; no
            // hashes or extra files are checked in that case.
            if (manifest?.files == null || manifest.files.Length == 0)
            {
                result.Warnings.Add("в manifest.json нет перечня файлов, контрольные суммы не проверены");
                result.Ok = true;
                return result;
            }

            // Entries are checked independently and problems accumulate, so one report lists every
            // bad file rather than stopping at the first.
            foreach (PackageManifestFile file in manifest.files)
                CheckFile(packageDir, file, result);

            // Runs even when entries failed, and only ever adds warnings, so extra files never
            // change Ok.
            CheckUnexpectedFiles(packageDir, manifest, result);

            // Ok depends only on Problems; any number of warnings still gives Ok = true.
            result.Ok = result.Problems.Count == 0;
            return result;
        }

        /// <summary>Проверяет наличие и контрольную сумму одного файла пакета.</summary>
        private static void CheckFile(string packageDir, PackageManifestFile file, Result result)
        {
            // Covers both a null array element and an entry without a name.
            if (String.IsNullOrEmpty(file?.name))
            {
                result.Problems.Add("в перечне файлов manifest.json есть запись без имени");
                return;
            }

            string path = Path.Combine(packageDir, file.name);
            if (!File.Exists(path))
            {
                result.Problems.Add("файл '" + file.name + "' объявлен в manifest.json, но отсутствует");
                return;
            }

            // Existence is tested first, so a missing file with no hash is reported only as
            // missing.
            if (String.IsNullOrEmpty(file.sha256))
            {
                result.Problems.Add("для файла '" + file.name + "' не указана контрольная сумма");
                return;
            }

            string actualHash;
            try
            {
                actualHash = crypto.hash_sha256(path);
            }
            catch (Exception e)
            {
                result.Problems.Add("не удалось вычислить контрольную сумму файла '" + file.name + "': " + e.Message);
                return;
            }

            // Case-insensitive, so a manifest hash in upper-case hex matches the same digest in
            // lower case.
            if (!String.Equals(file.sha256, actualHash, StringComparison.OrdinalIgnoreCase))
                result.Problems.Add("контрольная сумма файла '" + file.name + "' не совпадает");
        }

        /// <summary>
        /// Файлы пакета, которых нет в перечне его манифеста, попадают в предупреждения.
        /// manifest.json и записи внутри zip-архивов из перечня манифеста не учитываются.
        /// </summary>
        private static void CheckUnexpectedFiles(string packageDir, PackageManifest manifest, Result result)
        {
            string[] actual;
            try
            {
                // Directory.GetFiles without a search option lists only the top level, so files in
                // subdirectories are never reported.
                actual = Directory.GetFiles(packageDir);
            }
            catch (Exception e)
            {
                result.Warnings.Add("не удалось перечислить файлы пакета: " + e.Message);
                return;
            }

            HashSet<string> archiveEntries = CollectArchiveEntries(packageDir, manifest);

            foreach (string file in actual)
            {
                string name = Path.GetFileName(file);

                if (String.Equals(name, MANIFEST_FILE, StringComparison.OrdinalIgnoreCase))
                    continue;

                // Compares the bare file name with manifest names as written, ignoring case; a
                // manifest name that contains a subpath never matches here.
                if (manifest.files.Any(f => String.Equals(f?.name, name, StringComparison.OrdinalIgnoreCase)))
                    continue;

                // A file whose name appears inside a listed archive is accepted, for example
                // contents extracted next to that archive.
                if (archiveEntries.Contains(name))
                    continue;

                result.Warnings.Add("файл '" + name + "' не указан в manifest.json");
            }
        }

        /// <summary>Имена записей внутри zip-архивов, перечисленных в манифесте пакета.</summary>
        private static HashSet<string> CollectArchiveEntries(string packageDir, PackageManifest manifest)
        {
            // Ignores case, like the other name comparisons in this class.
            var names = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

            foreach (PackageManifestFile file in manifest.files)
            {
                // Only entries whose names end in ".zip", in any case, are opened.
                if (String.IsNullOrEmpty(file?.name) || !file.name.EndsWith(".zip", StringComparison.OrdinalIgnoreCase))
                    continue;

                string path = Path.Combine(packageDir, file.name);
                if (!File.Exists(path))
                    continue;

                // Any failure to open or read an archive is swallowed, and that archive adds no
                // names.
                try
                {
                    using (ZipArchive archive = ZipFile.OpenRead(path))
                        foreach (ZipArchiveEntry entry in archive.Entries)
                        {
                            // Keeps only the last path component, so "dir/a.txt" is stored as
                            // "a.txt"; directory entries yield an empty name and are skipped.
                            string name = Path.GetFileName(entry.FullName);
                            if (!String.IsNullOrEmpty(name)) names.Add(name);
                        }
                }
                catch
                {
                    // Не zip-архив — его записи не учитываем.
                }
            }

            return names;
        }
    }
}
