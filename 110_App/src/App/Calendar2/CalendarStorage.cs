/*
 * Stores calendars in files under one folder. FileTimestampStore keeps the last-update time as
 * text in a single file. FileCalendarReader writes each calendar as a JSON file named from its
 * year and region code, and reads back every file that matches a pattern. Both classes create the
 * folder before writing. When the folder or files are missing, they report that nothing is stored
 * rather than failing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Web.Script.Serialization;
using App.Resources;

namespace App.Calendar2
{
  /// <summary>
  /// Файловое хранилище календарей в указанном каталоге
  /// </summary>
  public abstract class CalendarStorage
  {
    /// <summary>
    /// Shared by both nested stores. CalendarFacade passes the same folder to each of them.
    /// </summary>
    protected string folderPath;

    internal CalendarStorage(string globalDirectory)
    {
      folderPath = globalDirectory;
    }

    /// <summary>
    /// Хранение даты последнего обновления календарей в файле
    /// </summary>
    public
    class FileTimestampStore :
      CalendarStorage, CalendarYear.ICalendarCache
    {
      public FileTimestampStore(string globalDirectory) : base(globalDirectory)
      {
      }

      public
      DateTime?
      GetLastUpdate()
      {
        string currentDateFilename = ToCompileDateName;
        DateTime currentDateTime;
        // A missing file or text that does not parse gives null, which makes BuildReport refresh
        // from the server.
        return File.Exists(currentDateFilename) && DateTime.TryParse(File.ReadAllText(currentDateFilename), out currentDateTime) ? currentDateTime : default(DateTime?);
      }

      public
      void
      SetLastUpdate(DateTime lastDate)
      {
        if (!Directory.Exists(folderPath))
          Directory.CreateDirectory(folderPath);

        // Written with the current culture's format, and TryParse reads with the current culture.
        // A change of culture between writing and reading can therefore fail to parse, which
        // yields null.
        string dateAsString = lastDate.ToString();

        // Overwrites the file, so only the latest time is kept.
        File.WriteAllText(ToCompileDateName, dateAsString);
      }

      private string ToCompileDateName
      {
        get
        {
          return Path.Combine(folderPath, StringTable.GetString23652());
        }
      }
    }

    /// <summary>
    /// Чтение и сохранение рабочих календарей в JSON-файлах
    /// </summary>
    public
    class FileCalendarReader :
      CalendarStorage, CalendarYear.ICalendarReader
    {
      public FileCalendarReader(string globalDirectory) : base(globalDirectory)
      {
      }

      /// <summary>
      /// Метод ищет в своем "слое" список рабочих 
      /// календарей из соответствующей среды
      /// </summary>
      /// <returns>Массив рабочих календарей субъектов РФ</returns>
      public
      IEnumerable<gartaro.datamart.Client.Рабочий_календарь>
      ReadAll()
      {
        // Returns null, not an empty list, when the folder is missing or no file matches. Load
        // then leaves the service's collections null.
        if (Directory.Exists(folderPath))
        {
          string[] files =
              Directory.GetFiles(folderPath, StringTable.GetString23653());
          if (files != null && files.Length != 0)
          {
            List<gartaro.datamart.Client.Рабочий_календарь> calsAC =
                new List<gartaro.datamart.Client.Рабочий_календарь>();

            foreach (string filename in files)
            {
              // Each matching file is read and deserialized whole, in the order GetFiles returns
              // them.
              string serializedText = File.ReadAllText(filename);
              gartaro.datamart.Client.Рабочий_календарь deserializedText =
                serializer.Deserialize<gartaro.datamart.Client.Рабочий_календарь>(serializedText);

              calsAC.Add(deserializedText);
            }

            return calsAC;
          }
        }

        return null;
      }


      /// <summary>
      /// Метод, осуществляющий сохранение рабочих 
      /// календарей в соответствующие системы хранилищ
      /// </summary>
      /// <param name="calendars">Массив рабочих 
      /// календарей для сохранения</param>
      public
      void
      WriteAll(
          IEnumerable<gartaro.datamart.Client.Рабочий_календарь> calendars)
      {
        if (!Directory.Exists(folderPath))
          Directory.CreateDirectory(folderPath);

        foreach (gartaro.datamart.Client.Рабочий_календарь calendar in calendars)
        {
          // The name depends only on year and region code, with one substring replaced. A later
          // calendar for the same pair overwrites the earlier file, so the folder keeps one file
          // per pair.
          string _filename = string.Format(StringTable.GetString23654(), calendar.Год, calendar.Регион.ОКАТО.Replace(StringTable.d(), StringTable.x()));
          File.WriteAllText(
              Path.Combine(folderPath, _filename),
              serializer.Serialize(calendar));
        }
      }

      /// <summary>
      /// A single static serializer shared by all FileCalendarReader instances.
      /// </summary>
      private static JavaScriptSerializer serializer = new JavaScriptSerializer();
    }
  }
}
