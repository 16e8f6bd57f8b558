using log4net;
using Newtonsoft.Json;
using MIRENOR.App.Core.Data;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace MIRENOR.App.Core.FileCache
{
    /// <summary>
    /// Класс позволяющий взаимодействовать со списком данных, который хранит элементы в файле.
    /// </summary>
    /// <typeparam name="T">Тип данных</typeparam>
    internal class FileCacheWorker<T> : IFileCacheWorker<T>, IDataWorker<T>, IDisposable
    {
        #region Private Fields

        /// <summary>
        /// Кодировка UTF-8 без BOM (byte order mark).
        /// </summary>
        private static readonly Encoding ENCODING = new UTF8Encoding(false);

        /// <summary>
        /// Размер буфера (в байтах). Размер копируемой за раз области памяти при записи и чтении из файла.
        /// </summary>
        private const int BUFFER_SIZE = 65_535;

        /// <summary>
        /// Базовый путь для сохранения временных файлов.
        /// </summary>
        private readonly string _baseDir = Settings.TempFolder;

        /// <summary>
        /// Количество байт занимаемых "Спецификация Unicode (BOM)" - данные, указывающие на порядок следования байт (в начале файла).
        /// </summary>
        private readonly byte ENCODING_BOM_BYTES_COUNT;

        /// <summary>
        /// Объект используемый для логирования.
        /// </summary>
        private ILog _log = LogManager.GetLogger(typeof(FileCacheWorker<T>));

        /// <summary>
        /// Путь до файла, который используется для хранения данных.
        /// </summary>
        private string _cacheFilePath;

        #endregion Private Fields

        #region Private Properties

        /// <summary>
        /// Читатель данных из файла.
        /// </summary>
        private StreamReader _sr;

        #endregion Private Properties

        #region Constructors

        /// <summary>
        /// Инициализирует объект для взаимодействия со списком.
        /// </summary>
        public FileCacheWorker() : this(null, true) { }

        /// <summary>
        /// Инициализирует объект для взаимодействия со списком.
        /// </summary>
        /// <param name="cacheFilePath">Путь до файла, который используется для хранения списка. Если файла нет, он будет создан.</param>
        /// <param name="isDeleteOldTempFile">Удалять ли старый файл, если файл существует?</param>
        protected FileCacheWorker(string cacheFilePath, bool isDeleteOldTempFile)
        {
            // Рассчитываем длину данных занимаемых префиксом
            byte[] bomData = ENCODING.GetPreamble();
            // GetPreamble returns an empty array for this encoding, so the count stays zero and
            // SeekToStart rewinds to offset 0; if the encoding ever emitted a BOM, reads would
            // skip exactly that many bytes.
            if (bomData != null)
            {
                ENCODING_BOM_BYTES_COUNT = (byte)bomData.Length;
            }

            if (!string.IsNullOrEmpty(cacheFilePath))
            {
                _cacheFilePath = cacheFilePath;
            }
            else
            {
                // Only the first 8 hex characters of the GUID are used, so default file names are
                // shorter but less unique than the copy paths from GenerateCopyPath.
                string tempFileName = Guid.NewGuid().ToString().Substring(0, 8);
                _cacheFilePath = Path.Combine(_baseDir, tempFileName + ".mirenor");
            }

            // Удаляем старый файл
            if (isDeleteOldTempFile)
            {
                SafeDelete(_cacheFilePath);
            }

            // Создаём необходимые подпапки, если их ещё не создали и перезаписываем старый файл, или если их нет - создаём его
            CreateDirectoryIfNotExist(_cacheFilePath);

            // The reader opens the file with OpenOrCreate, so this also creates an empty cache
            // file when none exists; InitCount then reads it through a copy.
            CreateOrReplaceCacheReader();
            // Count is computed once here by reading every line; later operations keep it up to
            // date instead of recounting.
            InitCount();
        }

        #endregion Constructors

        #region Public Properties

        /// <summary>
        /// Количество элементов в списке.
        /// </summary>
        public int Count {
            // Count is an in-memory mirror of the number of lines in the file and is only correct
            // as long as every change goes through this class.
            get {
                ThrowIfDisposed();
                return _count;
            } 
            private set
            {
                ThrowIfDisposed();
                _count = value;
            } 
        }
        private int _count;

        /// <summary>
        /// Объект освобождён.
        /// </summary>
        public bool IsDisposed { get; private set; }

        /// <summary>
        /// Путь до файла, который используется для хранения данных.
        /// </summary>
        public string CacheFilePath { get { return _cacheFilePath; } }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Добавляет объект в конец списка.
        /// </summary>
        public void Add(T dataItem)
        {
            ThrowIfDisposed();

            // Null is rejected because it would serialize to the literal line "null" and come back
            // as default(T).
            if (dataItem == null)
            {
                throw new ArgumentNullException("Переданный объект для добавления в список не может быть пустым.");
            }

            // Формируем путь для копии
            string newCopyFilePath = GenerateCopyPath();
            // Every change works on a copy of the file and swaps it in at the end, so a failed
            // write leaves the current list untouched.
            CreateDirectoryIfNotExist(newCopyFilePath);

            // Инициализируем параметры старта
            File.Copy(_cacheFilePath, newCopyFilePath, true);

            FileInfo fileCopyInfo = new FileInfo(newCopyFilePath);
            // A non-empty file already ends with a record and no trailing newline, so a separator
            // has to be written before the new one; lines are joined with newlines and never end
            // with one.
            bool writeNewLine = fileCopyInfo.Length > 0;

            // Инициализируем читателя/ писателя
            StreamWriter sw = CreateStreamWriter(newCopyFilePath);

            // Переменная, чтобы не пересчитывать количество элементов
            int newCount = 0;

            try
            {
                // Disposing the writer flushes the buffer; the copy has to be complete and closed
                // before ReplaceOldCacheWith moves it.
                using (sw)
                {
                    WriteNewLineOrChangeFlag(sw, ref writeNewLine);

                    // Переводим в Json
                    string json = JsonConvert.SerializeObject(dataItem, Formatting.None);
                    sw.Write(json);

                    newCount++;
                }
            }
            catch (Exception ex)
            {
                // On failure only the copy is removed and the original file and Count stay as they
                // were.
                SafeDelete(newCopyFilePath);
                throw new ApplicationException("Произошла ошибка при заполнении нового файла со списком.", ex);
            }

            // Заменяем старый файл новым
            ReplaceOldCacheWith(newCopyFilePath);

            // Обновляем количество элементов
            Count += newCount;
        }

        /// <summary>
        /// Добавляет элементы переданного списка в конец списка.
        /// </summary>
        public void AddRange(IEnumerable<T> dataItems)
        {
            // dataItems is enumerated only once, inside the write loop; null elements are not
            // checked and are written as "null" lines.
            ThrowIfDisposed();

            if (dataItems == null)
            {
                throw new ArgumentNullException("Переданный список объектов для добавления в список не может быть пустым.");
            }

            // Формируем путь для копии
            string newCopyFilePath = GenerateCopyPath();
            CreateDirectoryIfNotExist(newCopyFilePath);

            // Инициализируем параметры старта
            File.Copy(_cacheFilePath, newCopyFilePath, true);

            FileInfo fileCopyInfo = new FileInfo(newCopyFilePath);
            bool writeNewLine = fileCopyInfo.Length > 0;

            // Инициализируем читателя/ писателя
            StreamWriter sw = CreateStreamWriter(newCopyFilePath);

            // Переменная, чтобы не пересчитывать количество элементов
            int newCount = 0;

            try
            {
                // Заполняем копию файла
                using (sw)
                {
                    // An empty sequence still copies and replaces the file, and Count is
                    // unchanged.
                    foreach (T dataItem in dataItems)
                    {
                        WriteNewLineOrChangeFlag(sw, ref writeNewLine);

                        // Переводим в Json
                        string json = JsonConvert.SerializeObject(dataItem, Formatting.None);
                        sw.Write(json);

                        newCount++;
                    }
                }
            }
            catch (Exception ex)
            {
                SafeDelete(newCopyFilePath);
                throw new ApplicationException("Произошла ошибка при заполнении нового файла со списком.", ex);
            }

            // Заменяем старый файл новым
            ReplaceOldCacheWith(newCopyFilePath);

            // Обновляем количество элементов
            Count += newCount;
        }

        /// <summary>
        /// Получает элемент по индексу.
        /// </summary>
        public T GetByIndex(int index)
        {
            ThrowIfDisposed();

            if (index < 0)
            {
                throw new ArgumentException("Индекс не может быть отрицательным числом");
            }

            // The shared reader is rewound on every call, so lookup costs a linear scan from the
            // start; e.g. index 1000 reads 1000 lines before the wanted one.
            SeekToStart();

            // Пропускаем все строки до элемента с нужным индексом
            for (int i = 0; !_sr.EndOfStream && i < index; i++)
            {
                _sr.ReadLine();
            }

            // Достаём объект JSON
            if (!_sr.EndOfStream)
            {
                string json = _sr.ReadLine();

                return DeserializeJson<T>(json);
            }

            // An index past the end returns default(T) instead of throwing.
            return default;
        }

        /// <summary>
        /// Получает элементы из заданного диапазона.
        /// </summary>
        public IEnumerable<T> GetRange(int index, int length)
        {
            ThrowIfDisposed();

            if (index < 0)
            {
                throw new ArgumentException("Индекс не может быть отрицательным числом.");
            }

            if (length < 0)
            {
                throw new ArgumentException("Заданное количество элементов не может быть отрицательным числом.");
            }

            List<T> items = new List<T>();

            SeekToStart();

            // Пропускаем все строки до начала индекса
            for (int i = 0; !_sr.EndOfStream && i < index; i++)
            {
                _sr.ReadLine();
            }

            // Достаём объекты JSON
            if (!_sr.EndOfStream)
            {
                // If the range runs past the end the result is shorter; e.g. 10 items with index 8
                // and length 5 give 2 items.
                for (int i = 0; !_sr.EndOfStream && i < length; i++)
                {
                    // Достаём объект JSON
                    string json = _sr.ReadLine();

                    // Десериализовываем
                    T item = DeserializeJson<T>(json);
                    items.Add(item);
                }
            }

            return items;
        }

        /// <summary>
        /// Вставляет элемент на заданную позицию. Не поддерживается.
        /// </summary>
        public void InsertTo(int index, T dataItem)
        {
            // The file is append-only at the end, so insertion at a position is not offered.
            throw new NotSupportedException("Метод не поддерживается.");
        }

        /// <summary>
        /// Удаляет элемент по индексу.
        /// </summary>
        public void RemoveAt(int index)
        {
            ThrowIfDisposed();

            if (index < 0)
            {
                throw new ArgumentException("Индекс не может быть отрицательным числом.");
            }

            // Формируем путь для копии
            string newCopyFilePath = GenerateCopyPath();

            // The new file starts empty, so no separator is written before the first copied line.
            bool shouldWriteNewLine = false;
            StreamWriter sw = CreateStreamWriter(newCopyFilePath);

            int newCount = 0;

            try
            {
                using  (sw)
                {
                    // Rewinding inside the try means a read error also deletes the partial copy.
                    SeekToStart();

                    // Переносим старые элементы, пока не дойдём до заданного
                    for (int i = 0; !_sr.EndOfStream && i < index; i++)
                    {
                        // Достаём объект JSON
                        string json = _sr.ReadLine();

                        // Пропуск символа новой строки
                        WriteNewLineOrChangeFlag(sw, ref shouldWriteNewLine);

                        // Сохраняем строку старого файла в новый
                        sw.Write(json);
                        // Count is rebuilt from the lines actually written, so an index past the
                        // end leaves the file and Count the same.
                        newCount++;
                    }

                    // Если не достигли конца старого файла, то находимся на элементе, который нужно удалить
                    if (!_sr.EndOfStream)
                    {
                        // This drops exactly one line, the one at index.
                        _sr.ReadLine();

                        // Продолжаем перезапись оставшихся данных
                        while (!_sr.EndOfStream)
                        {
                            string json = _sr.ReadLine();

                            // Сначала пропуск символа новой строки
                            WriteNewLineOrChangeFlag(sw, ref shouldWriteNewLine);

                            // Сохраняем строку старого файла в новый
                            sw.Write(json);
                            newCount++;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                SafeDelete(newCopyFilePath);
                throw new ApplicationException("Произошла ошибка при заполнении нового файла со списком.", ex);
            }

            ReplaceOldCacheWith(newCopyFilePath);

            // Обновляем количество элементов
            Count = newCount;
        }

        /// <summary>
        /// Удаляет записи по индексу.
        /// </summary>
        public void RemoveRange(IEnumerable<int> indices)
        {
            ThrowIfDisposed();

            // indices is enumerated again for every line when Contains is called, so it should be
            // a materialized collection; duplicates and out-of-range values are ignored.
            foreach (int index in indices)
            {
                if (index < 0)
                {
                    throw new ArgumentException("Индекс не может быть отрицательным числом.");
                }
            }

            // Формируем путь для копии
            string newCopyFilePath = GenerateCopyPath();

            bool shouldWriteNewLine = false;
            StreamWriter sw = CreateStreamWriter(newCopyFilePath);

            int newCount = 0;
            
            try
            {
                using (sw)
                {
                    SeekToStart();

                    // Переносим старые элементы, пока не дойдём до заданного
                    int index = 0;
                    // Each pass reads exactly one line in either branch, which keeps index in step
                    // with the line number.
                    while (!_sr.EndOfStream)
                    {
                        // Перезаписываем/ или пропускаем данные
                        if (!indices.Contains(index))
                        {
                            // Первый пропуск символа новой строки
                            WriteNewLineOrChangeFlag(sw, ref shouldWriteNewLine);

                            string json = _sr.ReadLine();

                            // Сохраняем строку старого файла в новый
                            sw.Write(json);
                            newCount++;
                        }
                        else
                        {
                            _sr.ReadLine();
                        }

                        index++;
                    }
                }
            }
            catch (Exception ex)
            {
                SafeDelete(newCopyFilePath);
                throw new ApplicationException("Произошла ошибка при заполнении нового файла со списком.", ex);
            }

            ReplaceOldCacheWith(newCopyFilePath);

            // Обновляем количество элементов
            Count = newCount;
        }

        /// <summary>
        /// Обновляет элемент по его индексу.
        /// </summary>
        public void Update(int index, T dataItem)
        {
            ThrowIfDisposed();

            if (index < 0)
            {
                throw new ArgumentException("Индекс не может быть отрицательным числом.");
            }

            if (dataItem == null)
            {
                throw new ArgumentNullException("Переданный объект для добавления в список не может быть пустым.");
            }

            // Формируем путь для копии
            string newCopyFilePath = GenerateCopyPath();

            bool shouldWriteNewLine = false;
            StreamWriter sw = CreateStreamWriter(newCopyFilePath);

            try
            {
                using (sw)
                {
                    SeekToStart();

                    // Переносим старые элементы, пока не дойдём до заданного
                    int i = 0;
                    // An index past the end rewrites the file unchanged, with no error.
                    while (!_sr.EndOfStream)
                    {
                        // Если нашли элемент для замены
                        if (index == i)
                        {
                            WriteNewLineOrChangeFlag(sw, ref shouldWriteNewLine);

                            // Заменяем строку на новую
                            _sr.ReadLine();

                            // Переводим новый объект в Json
                            string json = JsonConvert.SerializeObject(dataItem, Formatting.None);

                            // Записываем строку нового файла
                            sw.Write(json);
                        }
                        else
                        {
                            WriteNewLineOrChangeFlag(sw, ref shouldWriteNewLine);

                            // Просто копируем данные из старого файла в новый
                            string json = _sr.ReadLine();

                            // Сохраняем строку старого файла в новый
                            sw.Write(json);
                        }

                        i++;
                    }
                }
            }
            catch (Exception ex)
            {
                SafeDelete(newCopyFilePath);
                throw new ApplicationException("Произошла ошибка при заполнении нового файла со списком.", ex);
            }

            ReplaceOldCacheWith(newCopyFilePath);
        }

        /// <summary>
        /// Обновляет данные по заданным парам (<индекс>, <данные>).
        /// </summary>
        public void UpdateRange(IEnumerable<KeyValuePair<int, T>> dataAndIndices)
        {
            ThrowIfDisposed();

            foreach (KeyValuePair<int, T> pair in dataAndIndices)
            {
                if (pair.Key < 0)
                {
                    throw new ArgumentException("Индекс не может быть отрицательным числом.");
                }

                if (pair.Value == null)
                {
                    throw new ArgumentNullException("Переданный объект для добавления в список не может быть пустым.");
                }
            }

            // Формируем путь для копии
            string newCopyFilePath = GenerateCopyPath();

            bool shouldWriteNewLine = false;
            StreamWriter sw = CreateStreamWriter(newCopyFilePath);

            try
            {
                using (sw)
                {
                    SeekToStart();

                    // Переносим старые элементы, пока не дойдём до заданного
                    int i = 0;
                    while (!_sr.EndOfStream)
                    {
                        // Проверяем, нужно ли обновлять элемент
                        bool needUpdate = false;
                        T updatedItem = default;
                        // If several pairs share a key, the first one in enumeration order wins.
                        foreach (KeyValuePair<int, T> pair in dataAndIndices)
                        {
                            // Если нашли элемент для замены
                            if (pair.Key == i)
                            {
                                needUpdate = true;
                                updatedItem = pair.Value;
                                break;
                            }
                        }

                        if (needUpdate)
                        {
                            WriteNewLineOrChangeFlag(sw, ref shouldWriteNewLine);

                            // Заменяем строку на новую
                            _sr.ReadLine();

                            // Переводим новый объект в Json
                            string json = JsonConvert.SerializeObject(updatedItem, Formatting.None);

                            // Записываем строку нового файла
                            sw.Write(json);
                        }
                        else
                        {
                            WriteNewLineOrChangeFlag(sw, ref shouldWriteNewLine);

                            // Просто копируем данные из старого файла в новый
                            string json = _sr.ReadLine();

                            // Сохраняем строку старого файла в новый
                            sw.Write(json);
                        }

                        i++;
                    }
                }
            }
            catch (Exception ex)
            {
                SafeDelete(newCopyFilePath);
                throw new ApplicationException("Произошла ошибка при заполнении нового файла со списком.", ex);
            }

            ReplaceOldCacheWith(newCopyFilePath);
        }

        /// <summary>
        /// Получает элементы из списка через yield.
        /// </summary>
        public IEnumerable<T> GetYieldItem()
        {
            ThrowIfDisposed();

            // Формируем путь для копии
            string newCopyFilePath = GenerateCopyPath();
            // The enumeration reads from its own copy, so the list can change during iteration
            // without upsetting the reader.
            Directory.CreateDirectory(Path.GetDirectoryName(newCopyFilePath));

            File.Copy(_cacheFilePath, newCopyFilePath, true);
            StreamReader sr = CreateStreamReader(newCopyFilePath);

            try
            {
                while (!sr.EndOfStream)
                {
                    string json = sr.ReadLine();
                    T item = DeserializeJson<T>(json);

                    // Because this is an iterator, none of the code runs until enumeration begins,
                    // including ThrowIfDisposed and the copy.
                    yield return item;
                }
            }
            finally
            {
                // The finally runs when enumeration finishes or the enumerator is disposed; an
                // enumeration that is abandoned without disposal leaves the copy file behind.
                if (sr != null)
                {
                    sr.Close();
                    sr.Dispose();
                }
                SafeDelete(newCopyFilePath);
            }
        }

        /// <summary>
        /// Рассчитывает количество элементов и заполняет свойство Count.
        /// </summary>
        private void InitCount()
        {
            int count = 0;

            foreach (T item in GetYieldItem())
            {
                count++;
            }

            Count = count;
        }

        /// <summary>
        /// Обновляет все элементы на основе переданного действия для каждого объекта.
        /// </summary>
        public void UpdateAll(Action<T> dataItemUpdateAction)
        {
            ThrowIfDisposed();

            if (dataItemUpdateAction == null)
            {
                throw new ArgumentNullException("Метод с логикой изменения элементов списка не может быть пустым.");
            }

            // Формируем путь для копии
            string newCopyFilePath = GenerateCopyPath();

            bool shouldWriteNewLine = false;
            StreamWriter sw = CreateStreamWriter(newCopyFilePath);

            // Unlike the other edits there is no catch here, so if the action or serialization
            // throws, the partial copy stays on disk and the original is kept.
            using (sw)
            {
                SeekToStart();

                // Проходим по всем элементам
                while (!_sr.EndOfStream)
                {
                    // Получаем элемент
                    string itemJson = _sr.ReadLine();
                    T item = DeserializeJson<T>(itemJson);

                    // Изменяем его
                    dataItemUpdateAction(item);

                    // Записываем в новый файл
                    WriteNewLineOrChangeFlag(sw, ref shouldWriteNewLine);

                    string updatedItemJson = JsonConvert.SerializeObject(item, Formatting.None);
                    sw.Write(updatedItemJson);
                }
            }

            ReplaceOldCacheWith(newCopyFilePath);
        }

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Записывает новую строку, если новый элемент записывается НЕ в самое начало файла.
        /// </summary>
        /// <param name="sw">Писатель.</param>
        /// <param name="shouldNewLine">Флаг использования новой строки.</param>
        private void WriteNewLineOrChangeFlag(StreamWriter sw, ref bool shouldNewLine)
        {
            if (shouldNewLine)
            {
                // Called before each record except the first, so records are separated by newlines
                // with none at the end.
                sw.WriteLine();
                return;
            }

            shouldNewLine = true;
        }

        /// <summary>
        /// Десериализовывает объект из строки формата JSON.
        /// </summary>
        /// <typeparam name="TJson">Тип объекта, в который нужно десериализовать.</typeparam>
        /// <param name="json">Строка формата JSON.</param>
        private TJson DeserializeJson<TJson>(string json)
        {
            try
            {
                return JsonConvert.DeserializeObject<TJson>(json);
            }
            catch (JsonException ex)
            {
                // The failing line is attached to the exception data so it can be logged, and then
                // the same exception is rethrown.
                ex.Data?.Add("ErrorJSON", json);
                throw;
            }
        }

        /// <summary>
        /// Переоткрывает читателя и присваивает новый объект читателя.
        /// </summary>
        private void CreateOrReplaceCacheReader()
        {
            DisposeCacheReader();
            _sr = CreateStreamReader(_cacheFilePath);
        }

        /// <summary>
        /// Создаёт читателя для файла со списком.
        /// </summary>
        /// <param name="filePath">Путь до файла со списком.</param>
        private StreamReader CreateStreamReader(string filePath)
        {
            // FileShare.Read lets several readers open the same file; writers and deletion need
            // this reader to be disposed first.
            FileStream fs = new FileStream(filePath, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read);
            return new StreamReader(fs, ENCODING, false, BUFFER_SIZE);
        }

        /// <summary>
        /// Уничтожает читателя файла со списком.
        /// </summary>
        private void DisposeCacheReader()
        {
            if (_sr != null)
            {
                _sr.Dispose();
                _sr = null;
            }
        }

        /// <summary>
        /// Генерирует уникальный путь до копии файла со списком.
        /// </summary>
        private string GenerateCopyPath()
        {
            // A full GUID keeps copies and backups from colliding with each other or with the
            // cache file.
            string tempFileName = $"{Guid.NewGuid()}.mirenor";
            return Path.Combine(_baseDir, tempFileName);
        }

        /// <summary>
        /// Создаёт писателя.
        /// </summary>
        /// <param name="filePath">Путь до файла со списком.</param>
        private StreamWriter CreateStreamWriter(string filePath)
        {
            CreateDirectoryIfNotExist(filePath);
            // append is true, but the path is always a fresh GUID name or a new copy, so appending
            // either starts an empty file or extends the copied content.
            return new StreamWriter(filePath, true, ENCODING, BUFFER_SIZE);
        }

        /// <summary>
        /// Создаёт директорию, если её нет.
        /// </summary>
        private void CreateDirectoryIfNotExist(string filePath)
        {
            string folderPath = Path.GetDirectoryName(filePath);
            if (!Directory.Exists(folderPath))
            {
                Directory.CreateDirectory(folderPath);
            }
        }

        /// <summary>
        /// Перемещает позицию курсора в начало файла со списком.
        /// </summary>
        private void SeekToStart()
        {
            _sr.BaseStream.Position = ENCODING_BOM_BYTES_COUNT;
            // Without discarding the buffer, the reader would keep returning data from its old
            // position after the stream is moved.
            _sr.DiscardBufferedData();
        }

        /// <summary>
        /// Заменяет старый файл со списком новым.
        /// </summary>
        /// <param name="newFilePath">Путь до нового файла, с которым произойдёт замена.</param>
        private void ReplaceOldCacheWith(string newFilePath)
        {
            try
            {
                ReplaceOldCacheWithInternal(newFilePath);
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при замене файла со списком на новый.", ex);
            }
        }

        /// <summary>
        /// The steps are: back up the file, close the reader, delete the old file, move the new one
        /// in; if the move fails the old content is restored from the backup.
        /// </summary>
        private void ReplaceOldCacheWithInternal(string newFilePath)
        {
            // Путь до резервной копии, создаётся при каждом изменении данных, и используется для восстановления списка в случае какой либо ошибки
            string backupPath = null;

            backupPath = GenerateCopyPath();
            File.Copy(_cacheFilePath, backupPath, true);

            // The backup is held open for reading during the swap so it stays in place until it is
            // no longer needed.
            using (StreamReader backupSr = CreateStreamReader(backupPath))
            {
                // Уничтожаем старого читателя, чтобы можно было удалить старый файл
                DisposeCacheReader();

                // Удаляем старый файл
                try
                {
                    File.Delete(_cacheFilePath);
                }
                catch (Exception)
                {
                    // В случае ошибки - создаём нового читателя и выходим
                    CreateOrReplaceCacheReader();
                    backupSr.Close();
                    SafeDelete(backupPath);

                    // The new copy is not removed on this path and remains in the temp folder.
                    throw;
                }

                try
                {
                    // Заменяем старый файл новым
                    File.Move(newFilePath, _cacheFilePath);

                    // Переинициализируем читателя
                    CreateOrReplaceCacheReader();

                    // и удаляем ненужные файлы
                    backupSr.Close();
                    SafeDelete(backupPath);
                }
                catch (Exception)
                {
                    try
                    {
                        // Восстанавливаем исходное состояние
                        File.Copy(backupPath, _cacheFilePath, true);

                        // Удаляем резервную копию
                        backupSr.Close();
                        SafeDelete(backupPath);
                    }
                    catch (Exception ex)
                    {
                        // Если не удалось восстановить данные из резервной копии
                        _log.Error("Произошла ошибка при восстановлении списка из резервной копии. Путь до файла со списком будет заменён на путь до резервной копии.", ex);

                        // Меняем путь на путь резервной копии
                        _cacheFilePath = backupPath;

                        // Уничтожаем и удаляем резервную копию
                        backupSr.Close();
                        backupSr.Dispose();
                    }
                    finally
                    {
                        // Переинициализируем читателя
                        if (_sr == null)
                        {
                            // _sr was set to null before the delete and is only reset on success,
                            // so the reader is recreated here after a failed move.
                            CreateOrReplaceCacheReader();
                        }
                    }

                    throw;
                }
            }
        }

        /// <summary>
        /// Безопасно удаляет файл по указанному пути.
        /// </summary>
        /// <param name="filePath">Путь до файла, который необходимо удалить.</param>
        private void SafeDelete(string filePath)
        {
            try
            {
                if (File.Exists(filePath))
                {
                    File.Delete(filePath);
                }
            }
            catch
            {
                // ignored
            }
        }

        /// <summary>
        /// Бросает исключение, если объект был освобождён.
        /// </summary>
        private void ThrowIfDisposed()
        {
            if (IsDisposed)
            {
                throw new ObjectDisposedException("Объект для работы с файлом со списком освобождён, создайте новый экземпляр и работайте с ним.");
            }
        }

        /// <summary>
        /// Освобождает занятые ресурсы.
        /// </summary>
        public void Dispose()
        {
            // Освобождаем всё
            DisposeCacheReader();

            // Удаляем файл сгенерированный для списка
            if (File.Exists(_cacheFilePath))
            {
                // The cache file is deleted on dispose, so its content does not outlive the
                // object, including a file passed in through the protected constructor.
                SafeDelete(_cacheFilePath);
            }

            IsDisposed = true;
        }

        /// <summary>
        /// The finalizer also deletes the file, so a list that is never disposed still cleans up,
        /// but only at an unknown time.
        /// </summary>
        ~FileCacheWorker()
        {
            Dispose();
        }

        #endregion Private Methods
    }
}
