/*
 * Keeps lot photos as files in one folder under the system temp directory and serves them to
 * callers as Фотография records. Photos enter that folder in two ways: copied in from a file
 * dialog, or linked as Windows shortcuts to photos in per-object folders under объекты_КМ.
 * Listing, preview, open and export methods all read the same folder and resolve shortcuts through
 * ResolvePhotoFilePath. Every photo, whether added by hand or reached through a shortcut, must
 * pass the same checks in TryGetRetpPhotoRejectionReason. The file also holds a few helpers for
 * logging and SQL text.
 */
using valvinia.mod.alravio.debtor;
using valvinia.mod.alravio.lot;
using Npgsql;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using log4net;


// Пространство имен
using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro
{
    public partial class Tested_over_gartaro_db : MarshalByRefObject, valvinia.mod.alravio.bind_ama.IМетоды, IDisposable, valvinia.mod.alravio.bind_ama.IМетоды_работы_с_фотографиями
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(Tested_over_gartaro_db));

        /// <summary>
        /// Used only as text inside rejection messages; keep it in step with
        /// IsAllowedRetpPhotoExtension, which holds the actual rule.
        /// </summary>
        private static readonly string AllowedPhotoExtensionsList = ".png, .jpg, .jpeg";

        /// <summary>
        /// Turns a leading "TOP n" into a trailing "LIMIT n". The regex runs on a lowercased copy,
        /// so its index is reused on the original text, which works while lowercasing keeps the
        /// length. Example: "SELECT TOP 5 * FROM t" matches "top 5" at index 7; removing 6
        /// characters (match plus the following space) and appending gives "SELECT * FROM t LIMIT
        /// 5".
        /// </summary>
        private string FixCommandTextTop(string commandText)
        {
            var match = System.Text.RegularExpressions.Regex.Match(commandText.ToLower(), @"top \d+");
            if (match.Success)
            {
                var items = match.Value.Split(' ');
                var total_records = Int32.Parse(items[1]);
                commandText = commandText.Remove(match.Index, match.Length + 1);
                commandText = String.Format("{0} LIMIT {1}", commandText, total_records);
            }
            return commandText;
        }

        /// <summary>
        /// Only writes a debug log entry, including the full HTML body; a null процедура, должник
        /// or АУ throws before anything is logged.
        /// </summary>
        public virtual void на_генерацию_документа(valvinia.mod.Deserializable_Процедура процедура, string filename, string file_body_html)
        {
            log.Debug(
                "ИНН должника: " + процедура.должник.ИНН + ", " +
                "ИНН АУ: " + процедура.АУ.ИНН + ", " +
                "название файла: " + filename + ", " +
                "тело документа: " + file_body_html);
        }

        private static string GetRetpPhotosRoot()
        {
            return Path.Combine(Path.GetTempPath(), "retp_photos");
        }

        /// <summary>
        /// Returns the shared root for every lot: the lot argument is not read, so all lots see the
        /// same set of files.
        /// </summary>
        private static string GetLotPhotosFolderPath(valvinia.mod.alravio.lot.Контекст lot)
        {
            return GetRetpPhotosRoot();
        }

        private static string GetKmObjectPhotosFolderPath(string gartaro_id)
        {
            return Path.Combine(GetRetpPhotosRoot(), "объекты_КМ", gartaro_id);
        }

        /// <summary>
        /// Broader than the extensions accepted by TryGetRetpPhotoRejectionReason. Files listed by
        /// these helpers can still be dropped later when ResolvePhotoFilePath validates them.
        /// </summary>
        private static readonly string[] s_image_extensions = new[] { ".png", ".jpg", ".jpeg", ".gif", ".bmp", ".webp" };

        private static bool IsImageFile(string path) =>
            s_image_extensions.Contains(Path.GetExtension(path).ToLower());

        /// <summary>
        /// Lists only the top level of the folder. A missing folder yields an empty array, not an
        /// exception.
        /// </summary>
        private static string[] GetImageFiles(string folder_path)
        {
            if (!Directory.Exists(folder_path))
                return new string[0];

            return Directory.GetFiles(folder_path)
                .Where(IsImageFile)
                .ToArray();
        }

        /// <summary>
        /// Like GetImageFiles but also keeps .lnk shortcuts, so the result mixes real photos with
        /// links. Because the listing is not recursive, the объекты_КМ subfolder under the same
        /// root is never included.
        /// </summary>
        private static string[] GetLotPhotoEntries(string folder_path)
        {
            if (!Directory.Exists(folder_path))
                return new string[0];

            return Directory.GetFiles(folder_path)
                .Where(path => IsImageFile(path) || Path.GetExtension(path).ToLower() == ".lnk")
                .ToArray();
        }

        /// <summary>
        /// Sorts by file name, ignoring case, so pages stay stable between calls. total is the
        /// count before paging. A negative offset counts as 0, and a limit of 0 or below means
        /// everything from the offset onward. Example: 7 photos with offset 5 and limit 10 give
        /// min(10, 7-5) = 2 entries, the sixth and seventh. An offset of 7 or more gives an empty
        /// page.
        /// </summary>
        protected static string[] TakePhotoPage(string[] photos, int offset, int limit, out int total)
        {
            var sorted_photos = (photos ?? new string[0])
                .OrderBy(path => Path.GetFileName(path), StringComparer.OrdinalIgnoreCase)
                .ToArray();
            total = sorted_photos.Length;
            if (total == 0)
                return new string[0];

            var normalized_offset = offset < 0 ? 0 : offset;
            if (normalized_offset >= sorted_photos.Length)
                return new string[0];

            var normalized_limit = limit <= 0
                ? sorted_photos.Length - normalized_offset
                : Math.Min(limit, sorted_photos.Length - normalized_offset);
            var page = new string[normalized_limit];
            Array.Copy(sorted_photos, normalized_offset, page, 0, normalized_limit);

            return page;
        }

        /// <summary>
        /// Uses the WScript.Shell COM object, so this only works on Windows with Windows Script
        /// Host available.
        /// </summary>
        private static void CreateShortcut(string shortcut_path, string target_path)
        {
            dynamic wsh = Activator.CreateInstance(Type.GetTypeFromProgID("WScript.Shell"));
            dynamic shortcut = wsh.CreateShortcut(shortcut_path);
            shortcut.TargetPath = target_path;
            shortcut.WorkingDirectory = Path.GetDirectoryName(target_path);
            shortcut.Save();
        }

        /// <summary>
        /// WScript.Shell's CreateShortcut opens an existing .lnk when one is at that path; nothing
        /// is saved here, so the file is only read.
        /// </summary>
        private static string ResolveShortcutTarget(string shortcut_path)
        {
            dynamic wsh = Activator.CreateInstance(Type.GetTypeFromProgID("WScript.Shell"));
            dynamic shortcut = wsh.CreateShortcut(shortcut_path);
            return (string)shortcut.TargetPath;
        }

        /// <summary>
        /// Returns the real photo path, or null when the entry is gone, the shortcut target is
        /// empty or missing, or the target fails the photo checks. A plain file is returned as is
        /// only if it passes the same checks.
        /// </summary>
        private static string ResolvePhotoFilePath(string file_path)
        {
            if (!File.Exists(file_path))
                return null;

            if (Path.GetExtension(file_path).Equals(".lnk", StringComparison.OrdinalIgnoreCase))
            {
                var target_path = ResolveShortcutTarget(file_path);
                if (string.IsNullOrWhiteSpace(target_path) || !File.Exists(target_path))
                    return null;
                if (!IsValidRetpPhotoFile(target_path))
                    return null;

                return target_path;
            }

            return IsValidRetpPhotoFile(file_path) ? file_path : null;
        }

        /// <summary>
        /// For each object id in the lot, creates "&lt;name&gt;.lnk" shortcuts in the lot folder,
        /// pointing at that object's valid photos. Checks run with show_warnings off, so bad files
        /// are skipped without any dialog. Running it twice does not add duplicate links for a
        /// photo whose default shortcut name is already taken.
        /// </summary>
        private static void AttachKmObjectPhotosToLot(valvinia.mod.alravio.lot.Контекст lot)
        {
            if (lot.идентификаторы_объектов_КМ == null || lot.идентификаторы_объектов_КМ.Length == 0)
                return;

            var lot_photos_folder = GetLotPhotosFolderPath(lot);
            Directory.CreateDirectory(lot_photos_folder);

            foreach (var gartaro_id in lot.идентификаторы_объектов_КМ)
            {
                if (string.IsNullOrWhiteSpace(gartaro_id))
                    continue;

                var km_object_photos_folder = GetKmObjectPhotosFolderPath(gartaro_id);
                foreach (var source_photo_path in FilterRetpPhotoFiles(GetImageFiles(km_object_photos_folder), false))
                {
                    var file_name = Path.GetFileName(source_photo_path);
                    var shortcut_path = Path.Combine(lot_photos_folder, file_name + ".lnk");
                    // If the default name is taken, every existing shortcut is resolved. When one
                    // already points at this source, comparing paths without regard to case, the
                    // photo is skipped; otherwise a numbered name such as "a.jpg (1).lnk" is used.
                    if (File.Exists(shortcut_path))
                    {
                        if (Directory.GetFiles(lot_photos_folder, "*.lnk").Any(existing_shortcut =>
                                string.Equals(ResolveShortcutTarget(existing_shortcut), source_photo_path, StringComparison.OrdinalIgnoreCase)))
                            continue;

                        shortcut_path = GetUniqueDestinationPath(lot_photos_folder, file_name + ".lnk");
                    }

                    CreateShortcut(shortcut_path, source_photo_path);
                }
            }
        }

        /// <summary>
        /// Shows a multi-select dialog and returns the chosen paths, or an empty array on cancel.
        /// </summary>
        public static string[] SelectPhotoFilesToAdd()
        {
            string[] selected_files = null;

            void show_dialog()
            {
                using (var dialog = new System.Windows.Forms.OpenFileDialog())
                {
                    dialog.Title = "Выберите фотографии";
                    dialog.Filter = "Изображения (*.png;*.jpg;*.jpeg)|*.png;*.jpg;*.jpeg|Все файлы (*.*)|*.*";
                    dialog.Multiselect = true;
                    dialog.CheckFileExists = true;

                    if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                        selected_files = dialog.FileNames;
                }
            }

            // When a form is open, the dialog runs on that form's UI thread through Invoke. Invoke
            // is synchronous, so selected_files is already set when the method returns.
            if (System.Windows.Forms.Application.OpenForms.Count > 0)
                System.Windows.Forms.Application.OpenForms[0].Invoke(new System.Windows.Forms.MethodInvoker(show_dialog));
            else
                show_dialog();

            return selected_files ?? new string[0];
        }

        private static void ShowRetpWarning(string message)
        {
            void show_warning()
            {
                System.Windows.Forms.MessageBox.Show(
                    message,
                    "Добавление фотографий",
                    System.Windows.Forms.MessageBoxButtons.OK,
                    System.Windows.Forms.MessageBoxIcon.Warning);
            }

            if (System.Windows.Forms.Application.OpenForms.Count > 0)
                System.Windows.Forms.Application.OpenForms[0].Invoke(new System.Windows.Forms.MethodInvoker(show_warning));
            else
                show_warning();
        }

        protected static bool IsAllowedRetpPhotoExtension(string extension)
        {
            return extension.Equals(".png", StringComparison.OrdinalIgnoreCase) ||
                   extension.Equals(".jpg", StringComparison.OrdinalIgnoreCase) ||
                   extension.Equals(".jpeg", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Returns true when the file is acceptable, leaving rejectionReason null; otherwise it
        /// returns false with "name (reason)". Checks run from cheapest to most costly: existence,
        /// extension, size against MaxManualPhotoFileSizeBytes, then a real decode. A null or blank
        /// path is reported as not found.
        /// </summary>
        protected static bool TryGetRetpPhotoRejectionReason(string path, out string rejectionReason)
        {
            rejectionReason = null;
            if (string.IsNullOrWhiteSpace(path) || !File.Exists(path))
            {
                rejectionReason = Path.GetFileName(path) + " (файл не найден)";
                return false;
            }

            var file_name = Path.GetFileName(path);
            if (!IsAllowedRetpPhotoExtension(Path.GetExtension(path)))
            {
                rejectionReason = file_name + " (допустимы только " + AllowedPhotoExtensionsList + ")";
                return false;
            }

            if (new FileInfo(path).Length > MaxManualPhotoFileSizeBytes)
            {
                rejectionReason = file_name + " (размер превышает 5 МБ)";
                return false;
            }

            if (!CanLoadAsImage(path))
            {
                rejectionReason = file_name + " (файл не является изображением или имеет неверный формат)";
                return false;
            }

            return true;
        }

        protected static bool IsValidRetpPhotoFile(string path)
        {
            return TryGetRetpPhotoRejectionReason(path, out _);
        }

        /// <summary>
        /// One rejection is shown on a single line after single_file_prefix; two or more are shown
        /// as a bullet list under multiple_files_prefix.
        /// </summary>
        protected static void ShowRetpPhotoRejectionWarning(IReadOnlyList<string> rejected_files, string single_file_prefix, string multiple_files_prefix)
        {
            if (rejected_files == null || rejected_files.Count == 0)
                return;

            if (rejected_files.Count == 1)
                ShowRetpWarning(single_file_prefix + ": " + rejected_files[0]);
            else
                ShowRetpWarning(
                    multiple_files_prefix + Environment.NewLine +
                    string.Join(Environment.NewLine, rejected_files.Select(name => "• " + name)));
        }

        /// <summary>
        /// Image.FromFile signals an unreadable or unsupported format with OutOfMemoryException and
        /// can also throw ArgumentException; both mean "not an image" here. Other exceptions
        /// propagate.
        /// </summary>
        private static bool CanLoadAsImage(string path)
        {
            try
            {
                using (var image = Image.FromFile(path))
                    return image.Width > 0 && image.Height > 0;
            }
            catch (OutOfMemoryException)
            {
                return false;
            }
            catch (ArgumentException)
            {
                return false;
            }
        }

        /// <summary>
        /// Splits the input into accepted paths and reasons for rejection. Accepted paths keep
        /// their input order. All rejections are reported in one warning, and only when
        /// show_warnings is true.
        /// </summary>
        public static string[] FilterRetpPhotoFiles(string[] file_paths, bool show_warnings = true)
        {
            if (file_paths == null || file_paths.Length == 0)
                return new string[0];

            var allowed_files = new List<string>(file_paths.Length);
            var rejected_files = new List<string>();
            foreach (var path in file_paths)
            {
                if (TryGetRetpPhotoRejectionReason(path, out var rejectionReason))
                    allowed_files.Add(path);
                else
                    rejected_files.Add(rejectionReason);
            }

            if (show_warnings)
            {
                ShowRetpPhotoRejectionWarning(
                    rejected_files,
                    "Файл не может быть добавлен",
                    "Следующие файлы не могут быть добавлены:");
            }

            return allowed_files.ToArray();
        }

        /// <summary>
        /// Despite the name, this applies every check in FilterRetpPhotoFiles, not only size, and
        /// shows warnings.
        /// </summary>
        public static string[] FilterManualPhotoFilesBySize(string[] selected_files)
        {
            return FilterRetpPhotoFiles(selected_files);
        }

        /// <summary>
        /// Builds base+suffix+extension so that folder + separator + name fits MaxFullPathLength.
        /// Only the base part is cut. Example: with 20 characters left, ".jpg" and " (1)", the base
        /// is cut to 12. If even the extension and suffix do not fit, a random hex name is used and
        /// the suffix is dropped. It throws when the folder alone uses up the length.
        /// </summary>
        private static string FitFileNameToFolder(string folder_path, string base_name, string extension, string middle_suffix = "")
        {
            var candidate = base_name + middle_suffix + extension;
            var available_for_name = MaxFullPathLength - folder_path.Length - 1;
            if (available_for_name <= 0)
                throw new PathTooLongException("Путь к папке фотографий слишком длинный для сохранения файла.");

            if (candidate.Length <= available_for_name)
                return candidate;

            var allowed_base_length = available_for_name - extension.Length - middle_suffix.Length;
            if (allowed_base_length <= 0)
            {
                return Guid.NewGuid().ToString("N").Substring(0, Math.Max(1, available_for_name - extension.Length)) + extension;
            }

            return base_name.Substring(0, allowed_base_length) + middle_suffix + extension;
        }

        /// <summary>
        /// Returns the first free path: "photo.jpg" is tried first, then "photo (1).jpg", "photo
        /// (2).jpg" and so on. The name is fitted to the path length at each try. Nothing is
        /// reserved, so the path is only free at the moment of the check.
        /// </summary>
        public static string GetUniqueDestinationPath(string folder_path, string file_name)
        {
            var original_name = Path.GetFileNameWithoutExtension(file_name);
            var extension = Path.GetExtension(file_name) ?? string.Empty;
            var shortened_name = FitFileNameToFolder(folder_path, original_name, extension);
            var full_path = Path.Combine(folder_path, shortened_name);
            if (!File.Exists(full_path))
                return full_path;

            var counter = 1;
            while (true)
            {
                var suffix = $" ({counter})";
                shortened_name = FitFileNameToFolder(folder_path, original_name, extension, suffix);
                full_path = Path.Combine(folder_path, shortened_name);
                if (!File.Exists(full_path))
                    return full_path;
                counter++;
            }
        }

        /// <summary>
        /// Keeps the aspect ratio and only shrinks, never enlarges. Example: a 400x300 image with a
        /// 125x125 limit gets scale min(0.3125, 0.4167) = 0.3125, so 125x94. Bad source sizes fall
        /// back to the limit itself, at least 1x1.
        /// </summary>
        private static Size GetPreviewSize(int originalWidth, int originalHeight, int maxWidth, int maxHeight)
        {
            if (originalWidth <= 0 || originalHeight <= 0)
                return new Size(Math.Max(1, maxWidth), Math.Max(1, maxHeight));

            if (originalWidth <= maxWidth && originalHeight <= maxHeight)
                return new Size(originalWidth, originalHeight);

            var scale = Math.Min((double)maxWidth / originalWidth, (double)maxHeight / originalHeight);
            var targetWidth = Math.Max(1, (int)Math.Round(originalWidth * scale));
            var targetHeight = Math.Max(1, (int)Math.Round(originalHeight * scale));
            return new Size(Math.Min(targetWidth, maxWidth), Math.Min(targetHeight, maxHeight));
        }

        /// <summary>
        /// Produces PNG bytes of the scaled image. Load or decode errors propagate to the caller.
        /// </summary>
        public static byte[] ResizeToBytes(string filePath, int maxWidth = 125, int maxHeight = 125)
        {
            using (var original = Image.FromFile(filePath))
            {
                var previewSize = GetPreviewSize(original.Width, original.Height, maxWidth, maxHeight);
                using (var bmp = new Bitmap(previewSize.Width, previewSize.Height))
                {
                    using (var graphics = Graphics.FromImage(bmp))
                    {
                        graphics.DrawImage(original, 0, 0, previewSize.Width, previewSize.Height);
                        using (var ms = new MemoryStream())
                        {
                            bmp.Save(ms, ImageFormat.Png);
                            return ms.ToArray();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Turns the same two decode exceptions as CanLoadAsImage into a logged warning and a null
        /// result; other errors still propagate.
        /// </summary>
        public static byte[] TryResizeToBytes(string filePath, int width = 125, int height = 125)
        {
            try
            {
                return ResizeToBytes(filePath, width, height);
            }
            catch (OutOfMemoryException exception)
            {
                log.Warn("Не удалось загрузить изображение для превью: " + filePath, exception);
                return null;
            }
            catch (ArgumentException exception)
            {
                log.Warn("Не удалось загрузить изображение для превью: " + filePath, exception);
                return null;
            }
        }

        /// <summary>
        /// Offset 0 and limit 0 mean no paging: every entry in the folder is returned.
        /// </summary>
        public virtual valvinia.mod.alravio.lot.Фотография[] фотографии_для_превью(valvinia.mod.alravio.lot.Контекст lot, int max_width, int max_height)
        {
            int total;
            return фотографии_для_превью(lot, max_width, max_height, 0, 0, out total);
        }

        public virtual valvinia.mod.alravio.lot.Фотография[] фотографии_для_превью(
            valvinia.mod.alravio.lot.Контекст lot,
            int max_width,
            int max_height,
            int offset,
            int limit,
            out int total)
        {
            // total counts folder entries before they are resolved and decoded, so a page can hold
            // fewer photos than limit when entries are skipped.
            var folder_path = GetLotPhotosFolderPath(lot);
            var photo_entries = GetLotPhotoEntries(folder_path);
            var page_photo_entries = TakePhotoPage(photo_entries, offset, limit, out total);
            var photos = new List<valvinia.mod.alravio.lot.Фотография>(page_photo_entries.Length);

            foreach (var photo          in page_photo_entries)
            {
                var resolved_photo_path = ResolvePhotoFilePath(photo);
                if (resolved_photo_path == null)
                    continue;

                var content = TryResizeToBytes(resolved_photo_path, max_width, max_height);
                if (content == null)
                    continue;

                // filename is the folder entry's own name (for a shortcut, "x.jpg.lnk"). This is
                // the name that открыть_фотографию and удалить_фотографии expect back.
                photos.Add(new valvinia.mod.alravio.lot.Фотография
                {
                    filename = Path.GetFileName(photo),
                    content = content
                });
            }
            return photos.ToArray();
        }

        /// <summary>
        /// Creates the object shortcuts first, then lists every entry in the lot folder by name
        /// only, without validation or content.
        /// </summary>
        public virtual valvinia.mod.alravio.lot.Фотография[] прикрепить_фотографии_объектов_КМ(valvinia.mod.alravio.lot.Контекст lot)
        {
            AttachKmObjectPhotosToLot(lot);

            var folder_path = GetLotPhotosFolderPath(lot);
            var photo_entries = GetLotPhotoEntries(folder_path);
            var photos = new List<valvinia.mod.alravio.lot.Фотография>(photo_entries.Length);

            foreach (var photo in photo_entries)
            {
                photos.Add(new valvinia.mod.alravio.lot.Фотография
                {
                    filename = Path.GetFileName(photo)
                });
            }

            return photos.ToArray();
        }

        /// <summary>
        /// The folder is created before the dialog opens. Rejected files are reported by
        /// FilterManualPhotoFilesBySize and are not copied.
        /// </summary>
        public virtual valvinia.mod.alravio.lot.Фотография[] добавить_фотографии(valvinia.mod.alravio.lot.Контекст lot)
        {
            var folder_path = GetLotPhotosFolderPath(lot);
            Directory.CreateDirectory(folder_path);

            var selected_files = FilterManualPhotoFilesBySize(SelectPhotoFilesToAdd());
            if (selected_files.Length == 0)
                return new valvinia.mod.alravio.lot.Фотография[0];

            var photos = new List<valvinia.mod.alravio.lot.Фотография>(selected_files.Length);
            foreach (var source_path in selected_files)
            {
                var file_name = Path.GetFileName(source_path);
                // Copies under a free name, so an existing photo is never overwritten. The
                // returned filename can therefore differ from the chosen file's name.
                var destination_path = GetUniqueDestinationPath(folder_path, file_name);
                File.Copy(source_path, destination_path);

                photos.Add(new valvinia.mod.alravio.lot.Фотография
                {
                    filename = Path.GetFileName(destination_path)
                });
            }

            return photos.ToArray();
        }

        /// <summary>
        /// Always returns an empty array. A null list is a no-op.
        /// </summary>
        public virtual valvinia.mod.alravio.lot.Фотография[] удалить_фотографии(
            valvinia.mod.alravio.lot.Контекст lot,
            string[] filenames)
        {
            var folder_path = GetLotPhotosFolderPath(lot);

            if (filenames == null)
                return new valvinia.mod.alravio.lot.Фотография[0];

            foreach (var file_name in filenames)
            {
                // Keeps only the last path segment, so deletion stays inside the lot folder.
                // Deleting a shortcut removes only the link, not the photo it points to.
                var safe_name = Path.GetFileName(file_name);
                var full_path = Path.Combine(folder_path, safe_name);

                if (File.Exists(full_path))
                    File.Delete(full_path);
            }

            return new valvinia.mod.alravio.lot.Фотография[0];
        }

        public virtual void открыть_папку_фотографий(valvinia.mod.alravio.lot.Контекст лот)
        {
            var folder_path = GetLotPhotosFolderPath(лот);
            Directory.CreateDirectory(folder_path);
            System.Diagnostics.Process.Start(folder_path);
        }

        /// <summary>
        /// A shortcut is opened through its target. If resolution or validation fails, the raw
        /// entry path is tried instead, and nothing happens when that file does not exist either.
        /// </summary>
        public virtual void открыть_фотографию(valvinia.mod.alravio.lot.Контекст лот, string filename)
        {
            var folder_path = GetLotPhotosFolderPath(лот);
            var safe_name = Path.GetFileName(filename);
            var full_path = Path.Combine(folder_path, safe_name);
            var resolved_path = ResolvePhotoFilePath(full_path) ?? full_path;

            if (File.Exists(resolved_path))
                System.Diagnostics.Process.Start(resolved_path);
        }

        /// <summary>
        /// Lists only entries that resolve to valid photos. For shortcuts, the reported name is the
        /// target file's name, not the .lnk name.
        /// </summary>
        public virtual valvinia.mod.alravio.lot.Фотография[] подготовить_фотографии_для_этп(valvinia.mod.alravio.lot.Контекст lot)
        {
            var folder_path = GetLotPhotosFolderPath(lot);
            var folder_entries = GetLotPhotoEntries(folder_path);
            var photos = new List<valvinia.mod.alravio.lot.Фотография>(folder_entries.Length);

            foreach (var entry in folder_entries)
            {
                var resolved_path = ResolvePhotoFilePath(entry);
                if (resolved_path == null)
                    continue;

                photos.Add(new valvinia.mod.alravio.lot.Фотография
                {
                    filename = Path.GetFileName(resolved_path)
                });
            }

            return photos.ToArray();
        }

        /// <summary>
        /// Returns an empty array when the name does not resolve to a valid photo; otherwise it
        /// returns one record with the full file bytes.
        /// </summary>
        public virtual valvinia.mod.alravio.lot.Фотография[] получить_фотографию_для_этп(valvinia.mod.alravio.lot.Контекст lot, string filename)
        {
            var folder_path = GetLotPhotosFolderPath(lot);
            var safe_name = Path.GetFileName(filename);
            var full_path = Path.Combine(folder_path, safe_name);
            var resolved_path = ResolvePhotoFilePath(full_path);
            if (resolved_path == null)
                return new valvinia.mod.alravio.lot.Фотография[0];

            return new[]
            {
                new valvinia.mod.alravio.lot.Фотография
                {
                    filename = Path.GetFileName(resolved_path),
                    content = File.ReadAllBytes(resolved_path)
                }
            };
        }

        /// <summary>
        /// The lot and both dates are not read; an empty array is always returned.
        /// </summary>
        public virtual valvinia.mod.alravio.lot.Фотография[] сообщить_LORDATEC_о_изменении_даты(valvinia.mod.alravio.lot.Контекст lot, string old_date, string new_date)
        {
            var photos = new List<valvinia.mod.alravio.lot.Фотография>();
            return photos.ToArray();
        }
    }
}
