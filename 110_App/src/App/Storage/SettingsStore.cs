/*
 * Keeps lists of NamedGroup objects in a Hashtable keyed by string and persists it as a
 * SOAP-serialized file. The file sits in a folder under either the per-user or the machine-wide
 * application data directory. One lazily created instance holds the table plus a MemoryStream with
 * its latest serialized form. Serialize2 refreshes that stream and Save writes it to disk, while
 * Load, ReadBytes and ReadEncryptedBytes refill the stream and call Deserialize. ValueType must be
 * set to an enum beforehand, because every reset goes through Initialize, which rebuilds the table
 * with one empty list per enum name.
 */
using System;
using System.Collections;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters;
using System.Windows.Forms;
using AmaCore;
using App.Controls2;
using App.Resources;

namespace App.Storage;

public class SettingsStore
{
    private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(MessageDisplay));

    private static SettingsStore instance = null;

    private static bool useAppData = false;

    private static string folderName = StringTable.DefaultFolderName();

    private static string fileName = StringTable.DefaultFileName();

    /// <summary>
    /// Enum whose member names become the table's keys on every reset.
    /// </summary>
    private static Type valueType = null;

    /// <summary>
    /// Form that parents the error messages and whose UI thread ShowLoadError is marshalled to.
    /// </summary>
    private static Form owner = null;

    private delegate void ErrorDelegate();

    // Читает только то, что пишет Serialize2: классы программы, Hashtable и ArrayList с ними и простые значения
    private sealed class EntriesBinder : SerializationBinder
    {
        /// <summary>
        /// Resolves the name through Type.GetType. For an array, the element type is tested, so
        /// string[] or arrays of program types pass. An unresolved or unlisted type raises
        /// SerializationException, which Deserialize catches and turns into a reset.
        /// </summary>
        public override Type BindToType(string assemblyName, string typeName)
        {
            var type = Type.GetType(typeName + ", " + assemblyName);
            var element = type != null && type.IsArray ? type.GetElementType() : type;

            if (element != null && (element.Assembly == typeof(SettingsStore).Assembly || element == typeof(Hashtable) || element == typeof(ArrayList) || element == typeof(object) || element == typeof(string) || element == typeof(DateTime) || element == typeof(decimal) || element.IsPrimitive))
            {
                return type;
            }

            throw new SerializationException(typeName);
        }
    }

    private Hashtable entries;

    private MemoryStream stream;

    /// <summary>
    /// Created on first access with an empty table; nothing is read from disk until Load or one of
    /// the Read methods is called.
    /// </summary>
    public static SettingsStore Instance
    {
        get
        {
            if (instance == null)
            {
                instance = new SettingsStore();
            }

            return instance;
        }
    }

    public static Type ValueType
    {
        get
        {
            return valueType;
        }
        set
        {
            // Only enums are kept; any other type shows an error and leaves the previous value in
            // place.
            if (value.IsEnum)
            {
                valueType = value;

                return;
            }

            MessageDisplay.LogAndShowError(Owner, StringTable.InvalidValueTypeMessage(), null);
        }
    }

    public static string FolderName
    {
        get
        {
            return folderName;
        }
        set
        {
            folderName = value.Length != 0 ? value : folderName;
        }
    }

    public static string FolderPath
    {
        get
        {
            // Reading this property creates the folder if it is missing.
            var folder = new DirectoryInfo(Path.Combine(Environment.GetFolderPath(UseAppData ? Environment.SpecialFolder.ApplicationData : Environment.SpecialFolder.CommonApplicationData), folderName));

            if (!folder.Exists)
            {
                folder.Create();
            }

            return folder.FullName;
        }
    }

    public static FileInfo StorageFile
    {
        get
        {
            return new FileInfo(Path.Combine(FolderPath, fileName));
        }
    }

    public static string StoragePath
    {
        get
        {
            return StorageFile.FullName;
        }
    }

    public static bool UseAppData
    {
        get
        {
            return useAppData;
        }
        set
        {
            useAppData = value;
        }
    }

    public static Form Owner
    {
        get
        {
            return owner;
        }
        set
        {
            owner = value;
        }
    }

    public Stream OpenStorageStream()
    {
        // OpenOrCreate makes an empty file when none exists; the caller owns the returned stream
        // and must close it.
        return new FileStream(StoragePath, FileMode.OpenOrCreate);
    }

    public Stream Stream
    {
        get
        {
            // Falls back to Initialize when nothing has been loaded, which can overwrite an
            // existing file with empty defaults.
            if (stream == null)
            {
                Initialize();
            }

            return stream;
        }
    }

    public byte[] GetBytes()
    {
        if (stream == null)
        {
            Initialize();
        }

        return stream.ToArray();
    }

    public byte[] GetEncryptedBytes()
    {
        if (stream == null)
        {
            Initialize();
        }

        // Zips the current snapshot as a single entry named by SettingsEntryName;
        // ReadEncryptedBytes unzips the entry with that same name.
        return ZipHelper.ZipBytes(StringTable.SettingsEntryName(), stream.ToArray());
    }

    public void Load()
    {
        if (StorageFile.Exists)
        {
            // The whole file is read into memory and handed to ReadBytes. A missing file leads to
            // Initialize, which writes nothing because there is no file.
            var file = new FileStream(StoragePath, FileMode.Open);
            var data = new byte[file.Length];

            file.Read(data, 0, (int)file.Length);
            file.Close();
            ReadBytes(data);
        }
        else
        {
            Initialize();
        }
    }

    public bool ReadBytes(byte[] data)
    {
        if (data == null)
        {
            Initialize();

            return false;
        }

        // Copying leaves the stream position at the end; Deserialize rewinds to 0 before reading.
        stream = new MemoryStream(data.Length);

        stream.Write(data, 0, data.Length);

        return Deserialize();
    }

    public bool ReadEncryptedBytes(byte[] data)
    {
        if (data == null)
        {
            Initialize();

            return false;
        }

        stream = new MemoryStream(ZipHelper.UnzipEntryBytes(StringTable.SettingsEntryName(), data));

        return Deserialize();
    }

    public void Serialize2()
    {
        try
        {
            stream = new MemoryStream();
            var formatter = new System.Runtime.Serialization.Formatters.Soap.SoapFormatter();

            // The Simple assembly style writes assembly names without version details, so data
            // written by one build can be read by another.
            formatter.AssemblyFormat = FormatterAssemblyStyle.Simple;

            formatter.Serialize(stream, entries);
        }
        catch (Exception ex)
        {
            MessageDisplay.ShowExceptionMessage(ex, null);
        }
    }

    private void ShowLoadError()
    {
        // When called off the UI thread, the method re-enters itself through Owner.Invoke so the
        // warning is shown on Owner's thread.
        if (Owner.InvokeRequired)
        {
            var handler = new ErrorDelegate(ShowLoadError);

            Owner.Invoke(handler);
        }
        else
        {
            MessageDisplay.ShowWarning(Owner, StringTable.LoadErrorMessage() + Environment.NewLine + StringTable.LoadErrorHint());
        }
    }


    // Десериализация из потока
    public bool Deserialize()
    {
        try
        {
            // An empty or absent stream is treated like missing data: the table is reset and false
            // is returned.
            if (stream != null && stream.Length > 0)
            {
                stream.Position = 0;

                var formatter = new System.Runtime.Serialization.Formatters.Soap.SoapFormatter();

                formatter.AssemblyFormat = FormatterAssemblyStyle.Simple;
                formatter.Binder = new EntriesBinder();

                entries = (Hashtable)formatter.Deserialize(stream);

                return true;
            }

            Initialize();

            return false;
        }
        catch (Exception ex)
        {
            // On any failure, including a type refused by EntriesBinder, the user is warned, the
            // error is logged and the table is reset. Because Initialize saves over an existing
            // file, a file that fails to load is replaced by empty defaults.
            ShowLoadError();

            log.Error(StringTable.DeserializeErrorMessage(), ex);

            Initialize();

            return false;
        }
    }
    // Сохраняет данные в файл

    public void Save()
    {
        FileStream file = null;

        try
        {
            Serialize2();

            // FileMode.Create truncates an existing file, so the file ends up holding only the
            // bytes written here.
            file = new FileStream(StoragePath, FileMode.Create);

            file.Write(stream.ToArray(), 0, (int)stream.Length);
        }
        catch (Exception ex)
        {
            MessageDisplay.ShowExceptionMessage(ex, null);
        }
        finally
        {
            if (file != null)
            {
                file.Close();
            }
        }
    }

    private SettingsStore()
    {
        entries = new Hashtable();
    }

    // Получить имена выбранных элементов
    public virtual ArrayList GetList(string key)
    {
        // Returns null for a key that has no list.
        return (ArrayList)entries[key];
    }

    // Добавляет элемент в список
    public virtual bool AddEntry(string key, NamedGroup group)
    {
        // Adds only when no group in the list under key already has the same label; otherwise
        // returns false.
        return AddEntryInternal(key, group);
    }

    // Добавляет или заменяет элемент выбора
    public virtual bool AddEntryWithPrimary(string key, NamedGroup group)
    {
        // Пытаемся удалить элемент с таким же именем, чтобы заменить его новым состоянием
        RemoveEntry(key, group.Label);

        return AddEntryInternal(key, group);
    }

    public virtual bool AddEntryWithAlias(string key, string oldName, NamedGroup group)
    {
        // The old group is removed before the add. If another group already has the new label, the
        // old one is gone and false is returned.
        RemoveEntry(key, oldName);

        return AddEntryInternal(key, group);
    }

    private bool AddEntryInternal(string key, NamedGroup group)
    {
        if (IsUnique(key, group.Label))
        {
            if ((ArrayList)entries[key] == null)
            {
                entries.Add(key, new ArrayList());
            }

            ((ArrayList)entries[key]).Add(group);

            return true;
        }

        return false;
    }

    // Проверяет, можно ли вставлять элемент с заданным именем
    public bool IsUnique(string key, string name)
    {
        // A key with no list counts as unique.
        var list = (ArrayList)entries[key];

        if (list != null)
        {
            foreach (NamedGroup item in list)
            {
                if (item.Label == name)
                {
                    return false;
                }
            }
        }

        return true;
    }

    // Искать элемент по имени
    private NamedGroup FindEntry(string key, string name)
    {
        // Expects a list under key and casts each item to NamedGroup; returns null when no label
        // matches.
        foreach (NamedGroup item in (ArrayList)entries[key])
        {
            if (item.Label == name)
            {
                return item;
            }
        }

        return null;
    }

    // Удалить элемент из списка с заданным именем 
    public virtual void RemoveEntry(string key, string name)
    {
        // Находим коллекцию выбранных элементов и удаляем элемент с заданным именем 
        ((ArrayList)entries[key]).Remove(FindEntry(key, name));
    }

    // Возвращает количество элементов в состоянии
    public virtual int CountEntries(string key)
    {
        if ((ArrayList)entries[key] == null)
        {
            return 0;
        }

        return ((ArrayList)entries[key]).Count;
    }

    // Инициализация

    private void Initialize()
    {
        // Without an enum type, only an error is shown; the table and the stream are left as they
        // are.
        if (valueType == null)
        {
            MessageDisplay.LogAndShowError(Owner, StringTable.InvalidValueTypeMessage(), null);
        }
        else
        {
            // Example: an enum with members A and B leaves exactly the keys "A" and "B", each with
            // an empty list; all other keys are dropped.
            entries.Clear();

            foreach (string name in Enum.GetNames(valueType))
            {
                entries.Add(name, new ArrayList());
            }

            stream = new MemoryStream();

            this.Serialize2();

            // An existing file is overwritten with these defaults. When no file exists, nothing is
            // written until Save is called.
            if (StorageFile.Exists)
            {
                Save();
            }
        }
    }
}
