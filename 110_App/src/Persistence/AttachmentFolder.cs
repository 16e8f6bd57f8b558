using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AmaCore;
using App.Resources;
using log4net;

namespace Persistence {
    /// <summary>
    /// Класс, описывающий весь список файлов, который необходимо отобразить
    /// </summary>
    public class AttachmentFolder {
        /// <summary>
        /// Закрытое поле. Список файлов
        /// </summary>
        private List<DocumentFile> items;

        /// <summary>
        /// Закрытое поле. Папка для записи файлов
        /// </summary>
        private DirectoryInfo directory;

        public List<DocumentFile> Items {
            get {
                // Created lazily, so Items is never null, even after being set to null.
                if (items == null) {
                    items = new List<DocumentFile>();
                }
                return items;
            }
            set {
                items = value;
            }
        }

        /// <summary>
        /// Получает список файлов, подходящих для выбора
        /// </summary>
        public List<DocumentFile> ActiveItems {
            get {
                // Files marked for deletion stay in Items until ApplyChanges and are only hidden
                // here.
                return Items.Where(file => file.GetKind() != SyncAction.Delete).ToList();
            }
        }

        /// <summary>
        /// Выясняет, есть ли измененные файлы
        /// </summary>
        public bool HasChanges {
            get {
                // Any state but NotChanged counts, deletions included.
                return Items.Count(file => file.GetKind() != SyncAction.NotChanged) != 0;
            }
        }

        /// <summary>
        /// Свойство доступа к основной папке
        /// </summary>
        public DirectoryInfo Directory {
            get {
                // A new DirectoryInfo each time, so Exists reflects the disk now rather than a
                // cached state.
                return directory = new DirectoryInfo(directory.FullName);
            }
        }

        /// <summary>
        /// Конструктор класса
        /// </summary>
        /// <param name="folder"></param>
        /// <param name="option"></param>
        public AttachmentFolder(DirectoryInfo folder, bool option) {
            // A missing folder gives an empty list; files arrive in their default state, and
            // option is not used.
            if (folder.Exists) {
                foreach (FileInfo file in folder.GetFiles()) {
                    Items.Add(new DocumentFile(file));
                }
            }
            // Set after the scan, so Directory must not be read before this line.
            directory = folder;
        }

        public AttachmentFolder(string path, bool option = false) : this(new DirectoryInfo(path), option) {
        }

        /// <summary>
        /// Получает имена файлов, которые необходимо сохранить в БД
        /// </summary>
        /// <returns>Список имен файлов</returns>
        public List<string> ApplyChanges() {
            List<string> names = new List<string>();
            try {
                // удаляем все файлы, которые нужно удалить
                foreach (DocumentFile file in Items.Where(item => item.GetKind() == SyncAction.Delete).ToArray()) {
                    if (file.DeleteFile()) {
                        Items.Remove(file); // если файл удалось удалить - просто удаляем его из списка
                    } else {
                        // A file that could not be deleted stays in Items, still marked Delete,
                        // and its name is returned.
                        names.Add(file.GetFileName());
                    }
                }
                // добавленные файлы переводим в неизмененное состояние
                Items.Where(item => (item.GetKind() == SyncAction.Create)).ToList().ForEach(item => item.SetKind(SyncAction.NotChanged));
                return names;
            } catch (Exception ex) {
                // Errors are only logged; the names gathered so far are returned, so a partial run
                // looks like success to the caller.
                Log.ErrorFormat(StringTable.CXf(), ex);
                return names;
            }
        }

        /// <summary>
        /// Возвращает список имен добавленных файлов
        /// </summary>
        /// <returns>Список имен файлов</returns>
        public List<string> CollectAddedNames() {
            List<string> names = new List<string>();
            try {
                // Added files are deleted from disk, undoing the import; the names returned are
                // those that could not be deleted.
                foreach (DocumentFile file in Items.Where(item => item.GetKind() == SyncAction.Create).ToArray()) {
                    if (file.DeleteFile()) {
                        Items.Remove(file); // если файл удалось удалить - просто удаляем его из списка
                    } else {
                        names.Add(file.GetFileName());
                    }
                }
                return names;
            } catch (Exception ex) {
                Log.ErrorFormat(StringTable.CXG(), ex);
                return names;
            }
        }

        /// <summary>
        /// Добавляет файлы в текущий список файлов
        /// </summary>
        /// <returns>Добавленные файлы</returns>
        public List<string> ImportFiles() {
            List<string> names = new List<string>();
            try {
                using (OpenFileDialog dialog = new OpenFileDialog()) {
                    dialog.Multiselect = true;
                    if (dialog.ShowDialog() == DialogResult.OK) {
                        if (!Directory.Exists) {
                            // The folder is created only after the user confirms, so cancelling
                            // leaves no empty folder.
                            Directory.Create(); // если папки нет - создаем её
                        }
                        foreach (string fileName in dialog.FileNames) {
                            FileInfo source = new FileInfo(fileName);
                            // Names are compared case-sensitively, although the file system
                            // ignores case, so Report.pdf and report.pdf both pass this check.
                            if (Items.FindIndex(item => item.GetFileName() == source.Name) == -1) {
                                // Directory is formatted through its ToString.
                                string target = string.Format(StringTable.CXg(), Directory, source.Name);
                                // CopyTo without overwrite throws if the target already exists on
                                // disk, which aborts the remaining files; those copied already
                                // stay in Items.
                                source.CopyTo(target); // копируем файл в папку с файлами
                                Items.Add(new DocumentFile(new FileInfo(target), SyncAction.Create)); // добавляем файл в список файлов
                            } else {
                                MessageDisplay.ShowInformation(null, string.Format(StringTable.CXH(), source.Name));
                            }
                        }
                    }
                    // Returns every selected name, including duplicates that were skipped; after
                    // cancel the list is empty.
                    names = dialog.SafeFileNames.ToList();
                    return names;
                }
            } catch (Exception ex) {
                Log.ErrorFormat(StringTable.CXh(), ex);
                return names;
            }
        }

        /// <summary>
        /// Удаляет один файл из списка по объекту файла
        /// </summary>
        /// <param name="file">Файл</param>
        public void RemoveItem(DocumentFile file) {
            // Only a file added in this session is deleted from disk right away; an existing file
            // is just reset by ResetKind.
            if (file.GetKind() == SyncAction.Create) {
                if (file.DeleteFile()) {
                    Items.Remove(file);
                } else {
                    MessageDisplay.ShowInformation(null, string.Format(StringTable.CXI(), file.GetFile().Name));
                }
            } else {
                file.ResetKind();
            }
        }

        /// <summary>
        /// Удаляет файл из списка по его имени
        /// </summary>
        /// <param name="name">Имя файла</param>
        public void RemoveByName(string name) {
            DocumentFile file = Items.FirstOrDefault(item => item.GetFileName() == name);
            if (file != null) {
                RemoveItem(file);
            }
        }

        /// <summary>
        /// Открывает папку
        /// </summary>
        public void OpenDirectory() {
            if (!Directory.Exists) {
                Directory.Create();
            }
            System.Diagnostics.Process.Start(Directory.FullName);
        }

        /// <summary>
        /// Меняет папку (переименовывает её)
        /// </summary>
        /// <param name="id">Id новой папки</param>
        public void RenameDirectory(Guid id) {
            // The new folder is a sibling named by the Guid, so the current folder must have a
            // parent.
            DirectoryInfo target = new DirectoryInfo(Path.Combine(Directory.Parent.FullName, id.ToString()));
            // Comparing full paths makes renaming to the same id do nothing, instead of copying
            // the folder onto itself and deleting it.
            if (target.FullName == Directory.FullName) {
                return;
            }
            MoveContents(target);
            if (!Directory.Exists) {
                directory = target;
            }
        }

        /// <summary>
        /// Переносит файлы в новую папку
        /// </summary>
        /// <param name="target">Новая папка</param>
        public void MoveContents(DirectoryInfo target) {
            try {
                if (Directory.Exists) {
                    // An empty folder is deleted without creating the target.
                    if (Directory.GetFiles().Count() > 0) {
                        if (!target.Exists) {
                            target.Create();
                        }
                        foreach (FileInfo file in Directory.GetFiles()) {
                            // Copy without overwrite: a file already in the target throws, and the
                            // catch skips the delete below, so the source stays.
                            file.CopyTo(Path.Combine(target.FullName, file.Name));
                        }
                    }
                    // The source is deleted only after every copy has succeeded.
                    Directory.Delete(true);
                }
            } catch (Exception ex) {
                // A failure is logged and not rethrown, so the caller cannot tell whether the move
                // happened.
                Log.ErrorFormat(StringTable.CXi(), ex);
            }
        }

        /// <summary>
        /// Закрытое поле, помогающее записывать в лог исключения
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(typeof(AttachmentFolder));
    }
}
