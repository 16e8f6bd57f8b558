using System;
using System.Collections.Generic;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;

using log4net;

using ICSharpCode.SharpZipLib.Zip;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Класс описывает настройки выравнивания строки ФИО и Адрес
	/// </summary>
	[Serializable]
	public class LineAlign
	{
		public bool active;
		public float numX;
		public float numY;
		public float numZ;
		public string lineBase = "";
		public string name = "";
		public int number = 1;
	}

	/// <summary>
	/// Класс описывает настройки строки ФИО и Адрес
	/// </summary>
	[Serializable]
	[XmlInclude(typeof(LineAlign))]
	public class FieldsLine
	{
		public TypeField type;
		public LineAlign[] LineAlign;
		public string Title = "Title";
	}

	/// <summary>
	/// Класс описывает настройки констовой бумаги
	/// </summary>
	[Serializable]
	[XmlInclude(typeof(FieldsLine))]
	public class ConstrFields
	{
		public FieldsLine Name;
		public FieldsLine Address;
		public FieldsLine Index;
		public string imgName = "";
		public TypeData type = TypeData.From;

		public string LineName
		{
			get { return "Constr" + Enum.GetName(typeof(TypeData), type); }
		}

		public string LineImgName
		{
			get { return LineName + "ImgName"; }
		}
	}

	/// <summary>
	/// Класс описывает настройки выравнивания принимаемой и получаемой констовой бумаги
	/// </summary>
	[Serializable]
	[XmlInclude(typeof(ConstrFields))]
	public class ConstrCommon
	{
		#region fields
		internal ConstrFields constrFieldsTo;
		internal ConstrFields constrFieldsFrom;
		#endregion

		#region properties
		/// <summary>
		/// Выравнивание для получающей стороны
		/// </summary>
		public ConstrFields ConstrFieldsTo
		{
			get { return constrFieldsTo; }
			set { constrFieldsTo = value; }
		}

		/// <summary>
		/// Выравнивание для принимающей стороны
		/// </summary>
		public ConstrFields ConstrFieldsFrom
		{
			get { return constrFieldsFrom; }
			set { constrFieldsFrom = value; }
		}
		#endregion
	}

	/// <summary>
	/// Класс описывает обьекты из которых манипулируется список отдельных файлов для архиваци
	/// </summary>
	public class ZipFileNameEntry
	{

		public ZipFileNameEntry(string CurrentPath, string Path)
		{
			this.CurrentPath = CurrentPath;
			this.Path = Path;
		}

		public string CurrentPath;
		public string Path;
	}

	/// <summary>
	/// Класс описывает методы которые манипулируют заимморастворением настроек выравнивания констовой бумаги
	/// через архив
	/// </summary>
	public class ConstrUtils
	{
		#region fields
		protected static readonly ILog log = LogManager.GetLogger(typeof(ConstrUtils));
		#endregion

		/// <summary>
		/// Метод происвоения настроек из архива в выходные поля констовой бумаги
		/// </summary>
		/// <param name="AConstrFieldsTo">Поля констовой получателя</param>
		/// <param name="AConstrFieldsFrom">Поля констовой бумаги отправителя</param>
		public static void ImportNotification(ref ConstrFields AConstrFieldsTo, ref ConstrFields AConstrFieldsFrom)
		{
			ConstrCommon constrCommon;

			// The path is fixed under the application folder. When Import returns null, both ref
			// arguments keep the values they came in with.
			constrCommon = Import(Application.StartupPath + @"\ConstrSettings\pe_f119_settings.zip");
			if (constrCommon != null)
			{
				AConstrFieldsTo = constrCommon.ConstrFieldsTo;
				AConstrFieldsFrom = constrCommon.ConstrFieldsFrom;
			}
		}

		/// <summary>
		/// Метод происвоения настроек из архива c последующим удалением файла настроек
		/// </summary>
		/// <param name="fileZip">Имя архива с настройками</param>
		/// <returns>Обьект ConstrCommon</returns>
		public static ConstrCommon Import(string fileZip)
		{
			string curPath;
			string configPath;
			ConstrCommon constrCommon;

			curPath = Application.StartupPath + @"\img\";
			configPath = curPath + "settings.xml";

			if (File.Exists(fileZip))
			{
				ConstrUtils.ExtractFiles(fileZip, curPath);
				if (File.Exists(configPath))
				{
					constrCommon = ConstrUtils.DeserializeSettings(configPath);
					// This runs only after a successful read. If DeserializeSettings throws,
					// settings.xml is left on disk.
					File.Delete(configPath);
					return constrCommon;
				}
				else
				{
					CommonUtils.AlertWarning(null, "Не найдей файл настроек: " + Path.GetFileName(configPath));
				}
			}
			return null;
		}

		/// <summary>
		/// Метод создает список обьектов из массива строк
		/// </summary>
		/// <param name="files">Список файлов</param>
		/// <returns>ArrayList обьектов ZipFileNameEntry</returns>
		private static IList GetZipFileNameEntry(string[] files)
		{
			int cnt;
			ArrayList list;

			cnt = files.Length;
			list = new ArrayList();
			foreach (string fileName in files)
			{
				if (File.Exists(fileName))
				{
					list.Add(new ZipFileNameEntry(Path.GetDirectoryName(fileName), Path.GetFileName(fileName)));
				}
			}
			return list;
		}

		/// <summary>
		/// Метод читает настройки из файла
		/// </summary>
		/// <param name="fileName">Имя xml файла с настройками</param>
		/// <returns>Обьект ConstrCommon</returns>
		public static ConstrCommon DeserializeSettings(string fileName)
		{
			XmlSerializer xmls;
			StreamReader reader;
			ConstrCommon constrCommon;
			string dirImage;
			try
			{
				xmls = new XmlSerializer(typeof(ConstrCommon));
				reader = new StreamReader(fileName);
				constrCommon = new ConstrCommon();
				constrCommon = (ConstrCommon)xmls.Deserialize(reader);
				// Stored image paths are cut down to the bare file name and re-rooted next to the
				// xml file. For example, "D:\old\front.jpg" with settings in "...\img\" becomes
				// "...\img\front.jpg". Both From and To must be present in the xml.
				dirImage = Path.GetDirectoryName(fileName) + @"\";
				constrCommon.ConstrFieldsFrom.imgName = dirImage + Path.GetFileName(constrCommon.ConstrFieldsFrom.imgName);
				constrCommon.ConstrFieldsTo.imgName = dirImage + Path.GetFileName(constrCommon.ConstrFieldsTo.imgName);
				reader.Close();
				return constrCommon;
			}
			catch (Exception ex)
			{
				log.Error("Error in DeserializeSettings", ex);
				// Every failure, including a missing file or absent From/To sections, reaches the
				// caller wrapped in one exception.
				throw new Exception("Error in DeserializeSettings", ex);
			}
		}

		/// <summary>
		/// Метод комперсии файлов списка
		/// </summary>
		/// <param name="compressFile">Имя создаваемого архива</param>
		/// <param name="files">Список файлов для комперсии</param>
		public static void CompressFiles(string compressFile, string[] files)
		{
			IList arrayList;
			try
			{
				using (ZipOutputStream s = new ZipOutputStream(File.Create(compressFile)))
				{

					// Level 9 is the highest compression level SharpZipLib accepts (0-9).
					s.SetLevel(9); 
					arrayList = GetZipFileNameEntry(files);
					foreach (ZipFileNameEntry zipFile in arrayList)
					{
						string fileName = string.Format("{0}\\{1}", zipFile.CurrentPath, zipFile.Path);
						if (Directory.Exists(fileName))
						{
							ZipEntry dir = new ZipEntry(zipFile.Path);
							dir.DateTime = DateTime.Now;
							s.PutNextEntry(dir);
						}
						if (File.Exists(fileName))
						{
							try
							{
								using (FileStream fs = File.OpenRead(fileName))
								{
									// Only the file name goes into the archive, so the archive is
									// flat. Import therefore extracts everything into one folder,
									// which is where DeserializeSettings looks for the images.
									ZipEntry fileEntry = new ZipEntry(zipFile.Path);
									fileEntry.DateTime = DateTime.Now;
									// The length is set before PutNextEntry so the entry header
									// carries the size.
									fileEntry.Size = fs.Length;

									s.PutNextEntry(fileEntry);

									int sourceBytes = 1024;
									byte[] buffer = new byte[sourceBytes];
									bool FileIsWritten = false;
									while (!FileIsWritten)
									{
										sourceBytes = fs.Read(buffer, 0, buffer.Length);
										if (sourceBytes > 0)
										{
											s.Write(buffer, 0, sourceBytes);
										}
										else
										{
											FileIsWritten = true;
										}
									}
									fs.Close();
								}
							}
							catch (Exception e)
							{
								// A file that fails is logged and skipped, and the archive is
								// still finished with the remaining files.
								log.Error("Error in CompressFiles File: " + fileName, e);
							}
						}
					}

					// Finish writes the zip central directory. Without it the archive cannot be
					// read.
					s.Finish();
					s.Close();
				}
			}
			catch (Exception e)
			{
				log.Error("Error in CompressFiles", e);
				throw new Exception("Error in CompressFiles", e);
			}
		}

		/// <summary>
		/// Метод разарихивации файлов
		/// </summary>
		/// <param name="fileZip">Имя архива</param>
		/// <param name="OutCurrentPath">Путь вывода файлов из архива</param>
		private static void ExtractFiles(string fileZip, string OutCurrentPath)
		{
			try
			{
				using (ZipInputStream inStr = new ZipInputStream(File.OpenRead(fileZip)))
				{
					ZipEntry file = inStr.GetNextEntry();
					while (file != null)
					{
						string f = file.Name;
						// The trimmed name is used only in log messages. The path check uses the
						// original entry name.
						if (f.EndsWith("/")) { f = f.Remove(f.Length - 1, 1); }
						// Entries that resolve outside the output folder, such as "..\x.xml", are
						// logged and not written.
						string entryPath = GetEntryPath(OutCurrentPath, file.Name);
						if (entryPath == null)
						{
							log.Error("Error in ExtractFiles File: " + f + " is outside of the output folder");
						}
						else if (file.IsDirectory)
						{
							Directory.CreateDirectory(entryPath);
						}
						else
						{
							try
							{
								// Entries can arrive without a preceding directory entry, so the
								// parent folder is created on demand.
								if (!Directory.Exists(Path.GetDirectoryName(entryPath)))
								{
									Directory.CreateDirectory(Path.GetDirectoryName(entryPath));
								}
								// Any existing file at this path is overwritten.
								using (FileStream fs = File.Create(entryPath))
								{

									int sourceBytes = 1024;
									byte[] buffer = new byte[sourceBytes];
									bool FileIsWritten = true;
									while (FileIsWritten)
									{
										// Read returns 0 at the end of the current entry, not at
										// the end of the archive.
										sourceBytes = inStr.Read(buffer, 0, buffer.Length);
										if (sourceBytes > 0)
										{
											fs.Write(buffer, 0, sourceBytes);
										}
										else
										{
											FileIsWritten = false;
										}
									}
									fs.Close();
								}
							}
							catch (Exception ex)
							{
								log.Error("Error in ExtractFiles File: " + f, ex);
							}
						}
						file = inStr.GetNextEntry();
					}

					inStr.Close();
				}
			}
			catch (Exception e)
			{
				log.Error("Error in ExtractFiles", e);
				throw new Exception("Error in ExtractFiles", e);
			}
		}

		/// <summary>
		/// Возвращает полный путь элемента архива внутри папки вывода или null, если путь выходит за её пределы
		/// </summary>
		private static string GetEntryPath(string outPath, string entryName)
		{
			// An empty or null output path means the current directory.
			string root = Path.GetFullPath(string.IsNullOrEmpty(outPath) ? "." : outPath);
			// The trailing separator stops a sibling folder from passing the prefix test. Without
			// it, root "...\img" would accept "...\img2\a.txt".
			if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
			{
				root += Path.DirectorySeparatorChar;
			}
			string target = Path.GetFullPath(Path.Combine(root, entryName));
			// Windows paths are case-insensitive, so the prefix is compared ignoring case.
			if (!target.StartsWith(root, StringComparison.OrdinalIgnoreCase))
			{
				return null;
			}
			return target;
		}
	}
}
