using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters;
using System.Runtime.Serialization.Formatters.Soap;
using System.IO.Compression;
using GARTARO.Filters.Core.Zip;
using log4net;
using OBVEVO.Common;

namespace GARTARO.Filters.Core
{
	/// <summary>
	/// Класс, отвечающий за пользовательскую фильтрацию, принцип работы класса
	/// заключается в возможности сохранять настройки фильтра, т.е. на определенную 
	/// операцию можно сохранить фильтр, например фильтр накладных в режиме "приход",
	/// можно эти данные где-то сохранить и при последующем вызове фильтрации они будут восстановлены.
	/// </summary>
	public class UserFilter
	{
		private static ILog log = LogManager.GetLogger(typeof(Alert));

#region - singleton section -

		private static UserFilter _instance = null;
		/// <summary>
		/// Возвращает единственный экземпляр класса
		/// </summary>
		public static UserFilter Instance
		{
			get
			{
				if (_instance == null) _instance = new UserFilter();
				return _instance;
			}
		}
#endregion

		private static bool _userDirectory = false;
		private static string _applicationName = "EvvoTo";
		private static string _userfilterfilename = "UserFilters.xml";
		private Hashtable UserFilterTypes;
		private static Type _UserFilterTypeEnum = null;
		private MemoryStream _stream;

		private static Form _formForAlert = null;

		/// <summary>
		/// Возвращает и задает перечисление для работы(поиска и сохранения) пользовательских фильтров
		/// </summary>
		public static Type UserFilterTypeEnum
		{
			set
			{
                if (value.IsEnum)
                {
                    _UserFilterTypeEnum = value;
                }
                else
                {
                    Alert.Error(_formForAlert, "Не задано перечисление типов пользовательских фильтров", null);
                }
			}
			get
			{
				return _UserFilterTypeEnum;
			}
		}
		/// <summary>
		/// Возвращает и задает имя приложения
		/// </summary>
		public static string ApplicationName
		{
			set
			{
				_applicationName = (value.Length == 0) ? _applicationName : value;
			}
			get
			{
				return _applicationName;
			}
		}
		/// <summary>
		/// Возвращает путь к директории пользовательских фильтров
		/// </summary>
		public static string ApplicationDirectoryName
		{
			get
			{
				DirectoryInfo di =
					new DirectoryInfo(Path.Combine(Environment.GetFolderPath(
						                               (_userDirectory) ? Environment.SpecialFolder.ApplicationData : Environment.SpecialFolder.CommonApplicationData),
					                               _applicationName));
				if (!di.Exists)
					di.Create();
				return di.FullName;
			}
		}
		/// <summary>
		/// Возвращает путь к файлу пользовательских фильтров
		/// </summary>
		public static FileInfo UserFilterFile
		{
			get { return new FileInfo(Path.Combine(ApplicationDirectoryName, _userfilterfilename)); }
		}
		/// <summary>
		/// Возвращает имя файла пользовательских фильтров
		/// </summary>
		public static string UserFilterFileName
		{
			get { return UserFilterFile.FullName; }
		}
		/// <summary>
		/// Возвращает и задает IsUserDirectory
		/// </summary>
		public static bool IsUserDirectory
		{
			set
			{
				_userDirectory = value;
			}
			get
			{
				return _userDirectory;
			}
		}
		/// <summary>
		/// Определяет форму для оповещения в случае возникновения ошибок при работе с пользовательским фильтром
		/// </summary>
		public static Form FormForAlert
		{
			get { return _formForAlert; }
			set { _formForAlert = value; }
		}

		public Stream FilterFileStream
		{
			get
			{
				return new FileStream(UserFilterFileName, System.IO.FileMode.OpenOrCreate);
			}
		}

		public Stream FilterStream
		{
			get
			{
				if (_stream == null) init_filter();
				return _stream;
			}
		}

		public byte[] StreamBuffer
		{
			get
			{
				if (_stream == null) init_filter();
				return _stream.ToArray();
			}
		}

		public byte[] ZippedBuffer
		{
			get
			{
				if (_stream == null) init_filter();
				return ZipUtilities.CompressBytes("userfilters.xml", _stream.ToArray());
			}
		}

		/// <summary>
		/// Запись в поток фильтра - данных о пользовательском фильтре из файла сохранённого фильтра
		/// </summary>
		public void FillStreamFromUserFilterFile()
		{
			if (UserFilterFile.Exists)
			{
				FileStream _fstr = new FileStream(UserFilterFileName, FileMode.Open);
				byte[] buf = new byte[_fstr.Length];
				_fstr.Read(buf, 0, (int) _fstr.Length);
				_fstr.Close();
				FillStreamFromBytes(buf);
			}
			else
			{
				init_filter();
			}
		}

		/// <summary>
		/// Запись в поток фильтра - данных о пользовательском фильтре из потока
		/// </summary>
		/// <returns>Возвращает true если успешно восстановился фильтр из потока</returns>
		public bool FillStreamFromBytes(byte[] buffer)
		{
			if (buffer == null)
			{
				init_filter();
				return false;
			}
			_stream = new MemoryStream(buffer.Length);
			_stream.Write(buffer, 0, buffer.Length);
			return Deserialize();
		}

		public bool FillStreamFromZippedBytes(byte[] buffer)
		{
			if (buffer == null)
			{
				init_filter();
				return false;
			}
			return FillStreamFromBytes(ZipUtilities.ExtractBytes("userfilters.xml", buffer));
		}

		/// <summary>
		/// Сохранение пользовательского фильтра
		/// </summary>
		public void Serialize()
		{
			try
			{
				MemoryStream ms = new MemoryStream();
				SoapFormatter sf = new SoapFormatter();
				sf.AssemblyFormat = FormatterAssemblyStyle.Simple;
				sf.Serialize(ms, UserFilterTypes);
				_stream = ms;
			}
			catch (Exception ex)
			{
				Alert.ShowErrorBox(ex, null);
			}
		}

		private void do_init_filter()
		{
			if (_formForAlert != null && _formForAlert.InvokeRequired)
			{
				OnInitFilter init = new OnInitFilter(do_init_filter);
				_formForAlert.Invoke(init);
			}
			else 
				Alert.Warning(_formForAlert, "При восстановлении состояния пользовательских фильтров произошла ошибка." + Environment.NewLine + "Будут установлены настройки фильтров по-умолчанию.");
		}
		/// <summary>
		/// Восстановление пользовательского фильтра
		/// </summary>
		/// <returns>Возвращает true если успешно восстановился фильтр</returns>
		public bool Deserialize()
		{
			try
			{
				
				if (_stream != null && _stream.Length > 0)
				{
					_stream.Position = 0;
					SoapFormatter sf = new SoapFormatter();
					sf.AssemblyFormat = FormatterAssemblyStyle.Simple;
					sf.Binder = new UserFilterTypesBinder();
					UserFilterTypes = (Hashtable) sf.Deserialize(_stream);
					return true;
				}
				else 
					init_filter();
				return false;
			}
			catch (Exception ex)
			{
				do_init_filter();
                //пишем ошибку в лог
                log.Error("Ошибка при загрузке файла пользовательских фильтров.", ex);
				init_filter();
				return false;
			}
		}
		/// <summary>
		/// Сохранение файла пользовательских фильтров
		/// </summary>
		public void SaveUserFilterFile()
		{
			FileStream fs = null;
			try
			{
				MemoryStream previous = _stream;
				Serialize();
				if (_stream == null || _stream == previous) return;
				fs = new FileStream(UserFilterFileName, System.IO.FileMode.Create);
				fs.Write(_stream.ToArray(), 0, (int) _stream.Length);
			}
			catch (Exception ex)
			{
				Alert.ShowErrorBox(ex, null);
			}
			finally
			{
				if (fs != null) fs.Close();
			}
		}
		#region constructor
		private UserFilter()
		{
			UserFilterTypes = new Hashtable();
		}
		#endregion

		/// <summary>
		/// получение списка из пользовательских фильтрации по определенному типу
		/// </summary>
		/// <param name="userfiltertype">Пользовательский тип фильрации (может быть строкой или нумератором)
		/// </param>
		/// <returns></returns>
		public virtual ArrayList GetNamedCustomDBFilters(string userfiltertype)
		{
			return (ArrayList) UserFilterTypes[userfiltertype];
		}

		/// <summary>
		/// добавление в список пользовательских фильтров
		/// </summary>
		/// <param name="userfiltertype">Пользовательский тип фильрации (может быть строкой или нумератором)
		/// </param>
		/// <param name="filter"></param>
		/// <returns></returns>
		public virtual bool AddFilter(string userfiltertype, NamedCustomDBFilter filter)
		{
			return AddToCollection(userfiltertype, filter);
		}

		/// <summary>
		/// Изменение данных для фильтра 
		/// </summary>
		/// <param name="userfiltertype">Пользовательский тип фильрации (может быть строкой или нумератором)
		/// </param>
		/// <param name="filter"></param>
		/// <returns></returns>
		public virtual bool ChangeFilter(string userfiltertype, NamedCustomDBFilter filter)
		{
			RemoveFilter(userfiltertype, filter.Name);
			return AddToCollection(userfiltertype, filter);
		}

		/// <summary>
		/// Изменение данных для фильтра
		/// </summary>
		/// <param name="userfiltertype">Пользовательский тип фильрации (может быть строкой или нумератором)
		/// </param>
		/// <param name="oldname"></param>
		/// <param name="filter"></param>
		/// <returns></returns>
		public virtual bool ChangeFilter(string userfiltertype, string oldname, NamedCustomDBFilter filter)
		{
			RemoveFilter(userfiltertype, oldname);
			return AddToCollection(userfiltertype, filter);
		}

		/// <summary>
		/// Добавить фильтр в коллекцию
		/// </summary>
		/// <param name="userfiltertype"></param>
		/// <param name="filter"></param>
		/// <returns></returns>
		private bool AddToCollection(string userfiltertype, NamedCustomDBFilter filter)
		{
			if (CheckFilterName(userfiltertype, filter.Name))
			{
				if (UserFilterTypes[userfiltertype] == null)
				{
					UserFilterTypes.Add(userfiltertype, new ArrayList());
				}
				((ArrayList) UserFilterTypes[userfiltertype]).Add(filter);
				return true;
			}
			return false;
		}

		/// <summary>
		/// Проверяет, что имя фильтра ещё не занято в списке данного типа
		/// </summary>
		/// <param name="userfiltertype"></param>
		/// <param name="name"></param>
		/// <returns></returns>
		public bool CheckFilterName(string userfiltertype, string name)
		{
			ArrayList list = (ArrayList) UserFilterTypes[userfiltertype];
			if (list != null)
				foreach (NamedCustomDBFilter o in list)
				{
					if (o.Name == name) return false;
				}
			return true;
		}

		/// <summary>
		/// Получение пользовательского фильра из коллекции фильтров
		/// </summary>
		/// <param name="userfiltertype"></param>
		/// <param name="name"></param>
		/// <returns></returns>
		private NamedCustomDBFilter GetUserDBFilter(string userfiltertype, string name)
		{
			ArrayList list = (ArrayList) UserFilterTypes[userfiltertype];
			foreach (NamedCustomDBFilter filter in list)
			{
				if (filter.Name == name)
					return filter;
			}
			return null;
		}

		/// <summary>
		/// удаление фильтра из списка
		/// </summary>
		/// <param name="userfiltertype">Пользовательский тип фильрации (может быть строкой или нумератором)
		/// </param>
		/// <param name="filtername"></param>
		public virtual void RemoveFilter(string userfiltertype, string filtername)
		{
			((ArrayList) UserFilterTypes[userfiltertype]).Remove(GetUserDBFilter(userfiltertype, filtername));
		}

		/// <summary>
		/// получение количества записей в фильтрах
		/// </summary>
		/// <param name="userfiltertype">Пользовательский тип фильрации (может быть строкой или нумератором)
		/// </param>
		/// <returns></returns>
		public virtual int FilterCount(string userfiltertype)
		{
			return
				(UserFilterTypes[userfiltertype] == null) ? 0 : ((ArrayList) UserFilterTypes[userfiltertype]).Count;
		}

		/// <summary>
		/// инициализация объекта(при возникновении ошибок)
		/// </summary>
		private void init_filter()
		{
            if (_UserFilterTypeEnum == null)
            {
                Alert.Error(_formForAlert, "Не задано перечисление типов пользовательских фильтров", null);
                return;
            }
			UserFilterTypes.Clear();
			string[] arr = Enum.GetNames(_UserFilterTypeEnum);
			foreach (string t in arr) UserFilterTypes.Add(t, new ArrayList());
			_stream = new MemoryStream();
			Serialize();
			if (UserFilterFile.Exists)
				SaveUserFilterFile();
		}
		private delegate void OnInitFilter();

		/// <summary>
		/// Пропускает только типы, которые пишет Serialize: таблицу и списки фильтров, сами фильтры
		/// с их спецификациями и описания таблиц и полей, на которые они ссылаются.
		/// </summary>
		private sealed class UserFilterTypesBinder : SerializationBinder
		{
			public override Type BindToType(string assemblyName, string typeName)
			{
				string assembly = new AssemblyName(assemblyName).Name;
				if (assembly == typeof(UserFilter).Assembly.GetName().Name
					|| assembly == typeof(OBVEVO.Common.CS.DataMap.UFieldD).Assembly.GetName().Name && typeName.StartsWith(typeof(OBVEVO.Common.CS.DataMap.UFieldD).Namespace + ".")
					|| assembly == typeof(Hashtable).Assembly.GetName().Name && (typeName == typeof(Hashtable).FullName || typeName == typeof(ArrayList).FullName))
					return null;
				throw new SerializationException("Тип " + typeName + " не относится к пользовательским фильтрам.");
			}
		}
	}
}
