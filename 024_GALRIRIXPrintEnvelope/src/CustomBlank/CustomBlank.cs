/*
 * Saves and loads envelope blank layouts, either as XML or as zip packages holding the XML plus
 * page background images. It also converts an older notification settings format into the same
 * layout model. Saving writes blank.xml and copies page images into a fresh temp folder, zips that
 * folder's files flat and deletes the folder. Loading unpacks a zip into a folder, deserializes
 * blank.xml or settings.xml and normalizes the result. Each XmlSerializer pass over the blank
 * model first calls SetCultureNumber, which changes the calling thread's culture and leaves it
 * changed. Blank XML is read with DTDs prohibited, and archive entries that would land outside the
 * unpack folder are skipped.
 */
using System;
using System.Text;
using System.Collections;
using System.IO;
using System.Drawing;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Globalization;
using System.Threading;
using ICSharpCode.SharpZipLib.Zip;
using log4net;
namespace GALRIRIX.PrintEnvelope.CustomBlank
{
	/// <summary>
	/// Pairs a file's directory with its bare file name, so CompressFiles can name each zip entry
	/// by the file name alone.
	/// </summary>
	public class ZipFileNameEntry
	{
		public string CurrentPath;
		public string Path;
		
		public ZipFileNameEntry(string CurrentPath, string Path)
		{
			this.CurrentPath = CurrentPath;
			this.Path = Path;
		}
	}
	
	public class FileUtils
	{
        /// <summary>
        /// Logger shared by all the static methods; DoLogBlank writes only at debug level.
        /// </summary>
        protected static log4net.ILog log = log4net.LogManager.GetLogger(typeof(FileUtils));

		/// <summary>
		/// Page images are looked up in imgPath by each page's BackgroundImagePath. Only the
		/// top-level files of the temp folder are zipped, because Directory.GetFiles is not
		/// recursive. The output file is created or overwritten by CompressFiles.
		/// </summary>
		public static void SaveToPackage(string fileName, string imgPath, ICustomBlank blank)
		{
			// A GUID-named folder under the system temp path gives each call its own workspace; if
			// such a folder already exists, the method throws rather than reuse it.
			string tempPath = Path.Combine(Path.GetTempPath(),Guid.NewGuid().ToString()) ;		
			if(Directory.Exists(tempPath))
			{
				throw new Exception("Error in build temporary directory");
			}
			Directory.CreateDirectory(tempPath);

			try
			{
				//Сериализуем файлы
				string xmlFileName = Path.Combine(tempPath,"blank.xml");
				SaveToXmlFile(xmlFileName, blank);
				//А теперь все картинки
				foreach(IPageSpecification page in blank.Pages)
				{
					string sourceFileName = Path.Combine(imgPath, page.BackgroundImagePath);
					string destFileName = Path.Combine(tempPath, page.BackgroundImagePath);
					// Images missing from imgPath are skipped silently, so a package can hold
					// fewer images than there are pages.
					if(File.Exists(sourceFileName))
					{
						File.Copy(sourceFileName,destFileName);					
					}
				}

				//Запаковываем
				CompressFiles(fileName,Directory.GetFiles(tempPath));
			}
			finally
			{
				// Runs even when serialization, copying or compression throws, so the temp folder
				// never outlives the call; by this point the zip has already been closed.
				Directory.Delete(tempPath,true);
			}
		}

        /// <summary>
        /// Copies the current culture by name, sets a comma decimal separator and an empty group
        /// separator, and installs the copy on the current thread. Nothing restores the old
        /// culture, so later formatting on that thread also uses these separators.
        /// </summary>
        private static void SetCultureNumber()
        {
            // Корректируем разделители
            CultureInfo ci = new CultureInfo(CultureInfo.CurrentCulture.Name);
            ci.NumberFormat.NumberDecimalSeparator = ",";
            ci.NumberFormat.NumberGroupSeparator = "";
            Thread.CurrentThread.CurrentCulture = ci;
        }

        /// <summary>
        /// Debug-dumps the blank before and after Templates.NormalizeBlank, so the two dumps show
        /// what normalization changed; the blank is modified in place.
        /// </summary>
        private static void NormalizeBlank(ICustomBlank blank)
        {
            log.Debug("До MergeBlanks");
            DoLogBlank(blank);
            // Нормализуем бланк
            Templates.NormalizeBlank(blank);
                        
            log.Debug("После MergeBlanks");
            DoLogBlank(blank);
        }

        /// <summary>
        /// Acts only when path is null. It then fills path with a new GUID-named temp folder and
        /// creates it, handing that folder back to the caller through ref. A non-null path is used
        /// as given.
        /// </summary>
        private static void SafePreareTemporaryDirectory(ref string path)
        {
            if (path == null)
            {
                path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
                log.ErrorFormat("Путь до папки с файлом XML: {0}", path);
                if (!Directory.Exists(path))
                {
                    // создаем
                    Directory.CreateDirectory(path);
                }
            }
        }

        /// <summary>
        /// Unpacks the archive into path and deserializes blank.xml from there; the images stay in
        /// that folder next to the XML. Throws if the archive cannot be read or blank.xml was not
        /// extracted.
        /// </summary>
        public static ICustomBlank LoadFromPackage(string fileName, ref string path)
		// Если path = null создает папку и кладет туда рисунки и XML
		// При path = null потом эту дерикторию можно будет грохнуть
        {
            SafePreareTemporaryDirectory(ref path);

            ExtractFiles(fileName, path);

            string xmlFileName = Path.Combine(path, "blank.xml");

            return LoadFromXmlFile(xmlFileName);
        }	
		
		/// <summary>
		/// Maps one old-format line onto a layout line: X is copied, Y moves up by 5.5 and Length
		/// grows by 2. Example: numX 10, numY 20, numZ 50, active true gives X 10, Y 14.5, Length
		/// 52, Enabled true.
		/// </summary>
		private static void Convert(ITextLineLocation tlloc, LineAlign la)
		{
			tlloc.X = la.numX;
			tlloc.Y = la.numY - 5.5F;
			tlloc.Length = la.numZ + 2;
			tlloc.Enabled = la.active;			
		}
		/// <summary>
		/// Overload for untyped items; the cast throws InvalidCastException when the object is not
		/// an ITextLineLocation.
		/// </summary>
		private static void Convert(Object otlloc, LineAlign la)
		{
			ITextLineLocation tlloc = (ITextLineLocation) otlloc;
			FileUtils.Convert(tlloc,la);			
		}
		public static void Convert(IList llines, LineAlign[] alines)
		{
			int i = 0;						
			foreach(ITextLineLocation tlloc in llines) 
			{
				if (i < alines.Length)
				{					
					Convert(tlloc, alines[i]);
				} else {
					tlloc.Enabled = false;					
				}
				i++;
			}
		}
		/// <summary>
		/// Normal lines take the old positions and every extra line is disabled, so only the normal
		/// location stays visible on a converted field.
		/// </summary>
		public static void Convert(IFieldSpecification field, LineAlign[] alines)
		{
			Convert(field.NormalLocation.Lines,alines);
			foreach(ITextLineLocation tlloc in field.ExtraLocation.Lines) 
			{
				tlloc.Enabled = false;	
			}			
		}
		/// <summary>
		/// Looks the field up by its upper-cased name; when no field matches, nothing changes.
		/// </summary>
		public static void Convert(Hashtable fields, string name, LineAlign[] alines)
		{
			IFieldSpecification field = (IFieldSpecification)fields[name.ToUpper()];
			if (field != null)
			{
				Convert(field, alines);
			}
		}
		public static void Convert(Hashtable fields, string name, FieldsLine flines)
		{
			Convert(fields, name, flines.LineAlign);
		}
		/// <summary>
		/// The machine-processing index field is looked up under two names, first "Индекс для
		/// машинной обработки", then "Индекс назначения для машинной обработки". alines[0] goes
		/// only to that field's first normal line; alines[1], when present, goes to the field named
		/// by name_index.
		/// </summary>
		public static void ConvertZipIndexes(Hashtable fields, string name_index, LineAlign[] alines)
		{
			IFieldSpecification field_to = (IFieldSpecification)fields["Индекс для машинной обработки".ToUpper()];
			if (field_to == null) 
			{
				field_to = (IFieldSpecification)fields["Индекс назначения для машинной обработки".ToUpper()];
			}
			if (field_to != null)
			{
				if (alines.Length > 0)
				{
					if (field_to.NormalLocation.Lines.Count > 0)
					{
						ITextLineLocation tlloc = (ITextLineLocation)field_to.NormalLocation.Lines[0];
						// The line keeps its own Length, which is saved before Convert and
						// restored after it, so only X, Y and Enabled come from the alignment.
						float f = tlloc.Length;
						FileUtils.Convert(tlloc, alines[0]);
						tlloc.Length = f;
						// Moves Y a further 4.5 up on top of Convert's 5.5. Example: numY 30
						// becomes 24.5 inside Convert, then 20 here.
						tlloc.Y -= 4.5F;
						tlloc.Enabled = alines[0].active;
					}
				}	
			}	
			// Runs even when the machine index field was not found. The second alignment is
			// wrapped in a one-element array, so the named field's later normal lines are
			// disabled.
			if (alines.Length > 1)
			{
				LineAlign[] temp = new LineAlign[] {alines[1]};
				Convert(fields, name_index, temp);
			}
			
		}
		/// <summary>
		/// Needs at least two pages: page 0 takes the ConstrFieldsTo data and page 1 the
		/// ConstrFieldsFrom data. Background paths are cut down to bare file names, dropping any
		/// folder part.
		/// </summary>
		public static void Convert(ICustomBlank blank, ConstrCommon constr)
		{
			// Отправление
			IPageSpecification page1 = (IPageSpecification)blank.Pages[0];
			page1.BackgroundImagePath = Path.GetFileName(constr.ConstrFieldsTo.imgName);
			Hashtable fields1 = FieldSpecificationUtil.PrepareHash(page1.Fields);
			Convert(fields1, "Строки «Кому»", constr.ConstrFieldsTo.Name);
			Convert(fields1, "Строки «Куда»", constr.ConstrFieldsTo.Address);
			ConvertZipIndexes(fields1, "Индекс места назначения", constr.ConstrFieldsTo.Index.LineAlign);
			
			IPageSpecification page2 = (IPageSpecification)blank.Pages[1];
			page2.BackgroundImagePath = Path.GetFileName(constr.ConstrFieldsFrom.imgName);
			Hashtable fields2 = FieldSpecificationUtil.PrepareHash(page2.Fields);
			Convert(fields2, "Строки «От кого»", constr.ConstrFieldsFrom.Name);
			Convert(fields2, "Строки «Откуда»", constr.ConstrFieldsFrom.Address);
			ConvertZipIndexes(fields2, "Индекс места отправления", constr.ConstrFieldsFrom.Index.LineAlign);			
		}
		
		/// <summary>
		/// Builds a fresh notify template, overlays the old settings on it, normalizes it, and then
		/// disables a fixed set of fields on each page.
		/// </summary>
		public static ICustomBlank LoadFromOldNotifyXmlFile(string fileName)
		{
			ConstrCommon constr = ConstrUtils.DeserializeSettings(fileName);
			ICustomBlank blank = Templates.BuildNotifyBlank();
			Convert(blank,constr);
			// Чистим бланк
            NormalizeBlank(blank);

			IPageSpecification page1 = blank.Pages[0] as IPageSpecification;
			foreach(IFieldSpecification ifs in page1.Fields)
			{
				// A listed name hits break and falls through to the Enabled = false after the
				// switch. Any other name reaches default, whose continue skips to the next field
				// and leaves it unchanged.
				switch(ifs.Name)
				{
					case "Строки «От кого»" :
						break;
					case "Строки «Откуда»" :
						break;			
					case "Номер идентификатора" :
						break;
					case "Почтампт" :
						break;
					case "Телефон отправителя" :
						break;
					case "Телефон получателя" :
						break;
					case "Индекс места отправления" :
						break;
					default :
						continue;
				}
				ifs.Enabled = false;
			}
			// Same pattern on the second page with its own list of names; fields in neither list
			// keep the state they got from the template and normalization.
			IPageSpecification page2 = blank.Pages[1] as IPageSpecification;			
			foreach(IFieldSpecification ifs in page2.Fields)
			{
				switch(ifs.Name)
				{
					case "Строки «Кому»" :
						break;
					case "Строки «Куда»" :
						break;
					case "Индекс назначения для машинной обработки" :
						break;
					case "Индекс места назначения" :
						break;
					case "Телефон получателя" :
						break;
					case "Исходящий номер" :
						break;
					case "Отметки отправителя" :
						break;				
					default :
						continue;
				}
				ifs.Enabled = false;
			}	
			return blank;
		}
		
		/// <summary>
		/// Works like LoadFromPackage but reads settings.xml in the old notify format instead of
		/// blank.xml.
		/// </summary>
		public static ICustomBlank LoadFromOldNotifyPackage(string fileName, ref string path)
		// Если path = null создает папку и кладет туда рисунки и XML
		// При path = null потом эту дерикторию можно будет грохнуть
		{
			SafePreareTemporaryDirectory(ref path);
			
			ExtractFiles(fileName, path);

			string xmlFileName = Path.Combine(path,"settings.xml");

			return LoadFromOldNotifyXmlFile(xmlFileName);			
		}		
			
		/// <summary>
		/// File.Create overwrites any existing file at fileName.
		/// </summary>
		public static void SaveToXmlFile(string fileName, ICustomBlank blank)
		{
			using (FileStream stream = File.Create(fileName))
			{
				try
				{	
					WriteBlankToStream(blank, stream);														
				}
				finally 
				{
					stream.Close();
				}
			}
		}
		
		/// <summary>
		/// Reads through the shared serializer and the DTD-free reader, then normalizes the blank
		/// before returning it; the thread culture is switched first and stays switched.
		/// </summary>
		public static ICustomBlank LoadFromXmlFile(string fileName)
		{
			ICustomBlank read;			
			// Создаем сериалайзер
			XmlSerializer xmlSerializer = CreateSerializerForBlank();
			using (FileStream stream = File.OpenRead(fileName))
			{
				try
				{
                    SetCultureNumber();
                    using (XmlReader reader = CreateSafeReader(stream))
                    {
                        read = xmlSerializer.Deserialize(reader) as CustomBlankTemplate;
                    }

				}
				finally
				{
					stream.Close();
				}
			}
            NormalizeBlank(read);
            return read;
		}

        /// <summary>
        /// Keeps only paths that exist as files, in input order; directories and missing paths are
        /// dropped.
        /// </summary>
        private static IList GetZipFileNameEntry(string[] files)
        {
            ArrayList list = new ArrayList();

            foreach (string item in files)
            {
                if (File.Exists(item))
                {
                    list.Add(new ZipFileNameEntry(Path.GetDirectoryName(item), Path.GetFileName(item)));
                }
            }
            return list;
        }

        /// <summary>
        /// Each entry is named by its bare file name, so the archive is flat. A file that fails to
        /// read is logged and left out; any other failure is rethrown wrapped.
        /// </summary>
        private static void CompressFiles(string compressFile, string[] files)
        {
            try
            {
                using (ZipOutputStream zipOutputStream = new ZipOutputStream(File.Create(compressFile)))
                {
                    // Level 9 is the highest deflate level SharpZipLib accepts.
                    zipOutputStream.SetLevel(9);
                    foreach (ZipFileNameEntry zipFileNameEntry in GetZipFileNameEntry(files))
                    {
                        // Rebuilds the full path from the two parts, joined by a backslash.
                        string str = string.Format("{0}\\{1}", zipFileNameEntry.CurrentPath, zipFileNameEntry.Path);
                        if (Directory.Exists(str))
                        {
                            ZipEntry entry = new ZipEntry(zipFileNameEntry.Path);
                            entry.DateTime = DateTime.Now;
                            zipOutputStream.PutNextEntry(entry);
                        }
                        if (File.Exists(str))
                        {
                            try
                            {
                                FileStream stream = File.OpenRead(str);
                                try
                                {
                                    ZipEntry entry2 = new ZipEntry(zipFileNameEntry.Path);
                                    entry2.DateTime = DateTime.Now;
                                    // The size is set before PutNextEntry, so the entry header
                                    // carries it.
                                    entry2.Size = stream.Length;
                                    zipOutputStream.PutNextEntry(entry2);
                                    int count = 1024;
                                    byte[] buffer = new byte[count];
                                    bool flag = false;
                                    // Copies in 1024-byte chunks until Read returns 0.
                                    while (!flag)
                                    {
                                        count = stream.Read(buffer, 0, buffer.Length);
                                        if (count > 0)
                                        {
                                            zipOutputStream.Write(buffer, 0, count);
                                        }
                                        else
                                        {
                                            flag = true;
                                        }
                                    }
                                    stream.Close();
                                }
                                finally
                                {
                                    if (stream != null)
                                    {
                                        ((IDisposable)stream).Dispose();
                                    }
                                }
                            }
                            catch (Exception error)
                            {
                                log.Error("Error in CompressFiles File: " + str, error);
                            }
                        }
                    }
                    // Finish writes the zip central directory, without which the archive cannot be
                    // opened.
                    zipOutputStream.Finish();
                    zipOutputStream.Close();
                }
            }
            catch (Exception exception)
            {
                log.Error("Error in CompressFiles", exception);
                // The original error is kept as InnerException.
                throw new Exception("Error in CompressFiles", exception);
            }
        }

        /// <summary>
        /// Extracts every entry under OutCurrentPath and recreates subfolders. Entries resolving
        /// outside that folder are logged and skipped. A failure writing one file is logged and the
        /// loop moves on, while errors opening or walking the archive are rethrown wrapped.
        /// </summary>
        private static void ExtractFiles(string fileZip, string OutCurrentPath)
        {
            try
            {
                using (ZipInputStream s = new ZipInputStream(File.OpenRead(fileZip)))
                {
                    ZipEntry theEntry = s.GetNextEntry();
                    while (theEntry != null)
                    {
                        string name = theEntry.Name;
                        // The trimmed name is used only in log messages; GetEntryTargetPath is
                        // given the untrimmed entry name.
                        if (name.EndsWith("/"))
                        {
                            name = name.Remove(name.Length - 1, 1);
                        }
                        string targetPath = GetEntryTargetPath(OutCurrentPath, theEntry.Name);
                        if (targetPath == null)
                        {
                            log.Error("Error in ExtractFiles File: " + name);
                        }
                        else if (theEntry.IsDirectory)
                        {
                            Directory.CreateDirectory(targetPath);
                        }
                        else
                        {
                            try
                            {
                                // Creates parent folders for file entries whose folder entry is
                                // absent or comes later in the archive.
                                if (!Directory.Exists(Path.GetDirectoryName(targetPath)))
                                {
                                    Directory.CreateDirectory(Path.GetDirectoryName(targetPath));
                                }
                                using (FileStream stream = File.Create(targetPath))
                                {
                                    int count = 1024;
                                    byte[] buffer = new byte[count];
                                    bool flag = true;
                                    while (flag)
                                    {
                                        // ZipInputStream.Read returns only the current entry's
                                        // data and 0 at its end, so the loop stops at the entry
                                        // boundary.
                                        count = s.Read(buffer, 0, buffer.Length);
                                        if (count > 0)
                                        {
                                            stream.Write(buffer, 0, count);
                                        }
                                        else
                                        {
                                            flag = false;
                                        }
                                    }
                                    stream.Close();
                                }
                            }
                            catch (Exception error)
                            {
                                log.Error("Error in ExtractFiles File: " + name, error);
                            }
                        }
                        theEntry = s.GetNextEntry();
                    }
                    s.Close();
                }
            }
            catch (Exception exception)
            {
                log.Error("Error in ExtractFiles", exception);
                throw new Exception("Error in ExtractFiles", exception);
            }
        }

        /// <summary>
        /// Resolves entryName against basePath to a full path, and returns null when the result
        /// falls outside basePath. Example: base C:\tmp\x with entry ..\y.txt resolves to
        /// C:\tmp\y.txt, which lacks the prefix C:\tmp\x\, so the result is null. An empty base
        /// means the current directory.
        /// </summary>
        private static string GetEntryTargetPath(string basePath, string entryName)
        {
            // Путь к элементу архива; null, если он выходит за пределы папки распаковки
            string baseFull = Path.GetFullPath(string.IsNullOrEmpty(basePath) ? "." : basePath);
            // The trailing separator makes the prefix test exact; without it, C:\tmp\x2\a would
            // pass for the base C:\tmp\x.
            if (!baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                baseFull += Path.DirectorySeparatorChar;
            }
            string target = Path.GetFullPath(Path.Combine(baseFull, entryName));
            if (!target.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase))
            {
                return null;
            }
            return target;
        }

        /// <summary>
        /// Reading and writing both use the root name "CustomBlank", so files written here read
        /// back only through a serializer with the same root.
        /// </summary>
        private static XmlSerializer CreateSerializerForBlank()
		{			
			// Создаем новый атребут корневого узла
			XmlRootAttribute xRoot = new XmlRootAttribute();
			xRoot.ElementName = "CustomBlank";			
			return new XmlSerializer(typeof(CustomBlankTemplate), xRoot);
		}

        private static XmlReader CreateSafeReader(Stream stream)
        {
            // Без DTD и внешних сущностей
            XmlReaderSettings settings = new XmlReaderSettings();
            // A document containing a DOCTYPE makes Deserialize throw, and with no resolver no
            // external resources are fetched.
            settings.DtdProcessing = DtdProcessing.Prohibit;
            settings.XmlResolver = null;
            return XmlReader.Create(stream, settings);
        }

		/// <summary>
		/// Switches the thread culture before serializing; the stream is left open and positioned
		/// after the XML.
		/// </summary>
		private static void WriteBlankToStream(ICustomBlank blank, Stream stream)
		{			
			SetCultureNumber();
		
			// Создаем сериалайзер
			XmlSerializer xmlSerializer = CreateSerializerForBlank();						
			// И наконец запись в файл или поток
			xmlSerializer.Serialize(stream, blank);
		}	
		
		/// <summary>
		/// Serializes into memory and reads the bytes back as text; the rewind is needed because
		/// writing leaves the position at the end.
		/// </summary>
		public static String ToXmlString(ICustomBlank blank)
		{
			// Создает XML в строку
			using (MemoryStream stream = new MemoryStream())
			{
				try
				{					
					WriteBlankToStream(blank, stream);
					stream.Flush();
					stream.Seek(0, SeekOrigin.Begin);
					using (StreamReader sr = new StreamReader(stream))
					{
						try
						{
							return sr.ReadToEnd();
						}
						finally 
						{
							sr.Close();
						}
					}
				}
				finally 
				{
					stream.Close();
				}
			}
		}
		
		/// <summary>
		/// StreamWriter encodes the text, plus a trailing newline, into memory and is flushed
		/// before the rewind, so the reader sees the whole document from its start.
		/// </summary>
		public static ICustomBlank ParseXmlString(String xml)
		{
            using (MemoryStream stream = new MemoryStream())
            {
                try
                {
                    using (StreamWriter sr = new StreamWriter(stream))
                    {
                        try
                        {
                            sr.WriteLine(xml);
                            sr.Flush();
                            stream.Seek(0, SeekOrigin.Begin);
                            // Создаем сериалайзер
                            XmlSerializer xmlSerializer = CreateSerializerForBlank();
                            SetCultureNumber();
                            // И наконец чтение из потока
                            ICustomBlank blank;
                            using (XmlReader reader = CreateSafeReader(stream))
                            {
                                blank = xmlSerializer.Deserialize(reader) as ICustomBlank;
                            }
                            NormalizeBlank(blank);
                            return blank;
                        }
                        finally
                        {
                            sr.Close();
                        }
                    }
                }
                finally
                {
                    stream.Close();
                }
            }		
		}

        /// <summary>
        /// Makes a deep copy through a round trip in XML; the copy comes back normalized, and
        /// anything the serializer does not write is lost.
        /// </summary>
        public static ICustomBlank CloneUsingString(ICustomBlank blank)
        {
            // Преобразуем в строку
            string xml = ToXmlString(blank);
            // И преобразуем обратно
            return FileUtils.ParseXmlString(xml);
        }

        /// <summary>
        /// Copies the file into memory so the file is closed on return. The MemoryStream is not
        /// disposed, because Image.FromStream needs its stream for as long as the image lives.
        /// </summary>
        public static Image LoadImageFromFile(string imageFileName)
        {
            using (FileStream stream = File.OpenRead(imageFileName))
            {
                try
                {
                    MemoryStream memory = new MemoryStream();
                    stream.CopyTo(memory);
                    memory.Position = 0;
                    return Image.FromStream(memory);
                }
                finally
                {
                    stream.Close();
                }
            }
        }  

        /// <summary>
        /// Dumps the name, the size and every field with its extra and normal line positions at
        /// debug level. Lines are enumerated as TextLineLocation, so each line must be of that
        /// class.
        /// </summary>
        private static void DoLogBlank(ICustomBlank blank)
        {
            int pageIndex = 0;
            log.DebugFormat("* * * * * Формат бланка \"{0}\" * * * * *", blank.Name);            
            log.DebugFormat("Высота: {0}; ширина: {1}", blank.Height, blank.Width);
            foreach (IPageSpecification page in blank.Pages)
            {
                log.DebugFormat("Страница №{0}", pageIndex);
                foreach (IFieldSpecification field in page.Fields)
                {
                    log.DebugFormat("Поле \"{0}\" (видимое {1})", field.Name, field.Enabled);
                    // Лог экстра-линий
                    log.Debug("ExtraLocation:");
                    foreach(TextLineLocation line in field.ExtraLocation.Lines)
                    {
                        log.DebugFormat("Точка ({0}, {1}); длина ({2})", line.X, line.Y, line.Length);
                    }
                    // Лог нормал-линий
                    log.Debug("NormalLocation:");
                    foreach (TextLineLocation line in field.NormalLocation.Lines)
                    {
                        log.DebugFormat("Точка ({0}, {1}); длина ({2})", line.X, line.Y, line.Length);
                    }
                }
                pageIndex++;
            }
            log.Debug("* * * * * * * * * * * * * * * * *");
        }
    }
}
