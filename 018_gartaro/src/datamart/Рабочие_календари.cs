using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json;

namespace gartaro.datamart
{
	/// <summary>
	/// Рабочие календари с Витрины данных, сохранённые в файловом хранилище: один календарь на год (с наибольшей ревизией).
	/// </summary>
	public static class Рабочие_календари
	{
		private const string Папка_календарей = "Рабочие календари";
		private const string Файл_даты_обновления = "updated.txt";

		private static string _папка;
		private static readonly Dictionary<int, Client.Рабочий_календарь> _календари = new Dictionary<int, Client.Рабочий_календарь>();

		public static void Использовать_путь_к_файловому_хранилищу(string путь_к_файловому_хранилищу)
		{
			_папка = Path.Combine(путь_к_файловому_хранилищу ?? string.Empty, Папка_календарей);
		}

		/// <summary>
		/// Читает календари, сохранённые в папке; без папки календарей нет.
		/// </summary>
		public static void Загрузить_из_папки()
		{
			lock (_календари)
			{
				_календари.Clear();
				if (_папка == null || !Directory.Exists(_папка)) return;
				foreach (var файл in Directory.GetFiles(_папка, "*.json"))
					Добавить(JsonConvert.DeserializeObject<Client.Рабочий_календарь>(File.ReadAllText(файл)));
			}
		}

		/// <summary>
		/// Запрашивает у Витрины календари новее сохранённых и сохраняет их в папку,
		/// если с прошлого обновления прошло не меньше заданного числа часов.
		/// </summary>
		public static void Обновить_с_сервера(Client client, int? год_больше = null, int часов_между_обновлениями = 24)
		{
			Загрузить_из_папки();
			var файл_даты = Path.Combine(_папка, Файл_даты_обновления);
			DateTime обновлено;
			if (File.Exists(файл_даты) && DateTime.TryParse(File.ReadAllText(файл_даты), out обновлено)
				&& (DateTime.Now - обновлено).TotalHours < часов_между_обновлениями)
				return;

			int ревизия;
			lock (_календари) ревизия = _календари.Values.Select(к => к.Revision).DefaultIfEmpty(0).Max();
			var новые = client.Получить_рабочие_календари(ревизия, год_больше) ?? new Client.Рабочий_календарь[0];
			Directory.CreateDirectory(_папка);
			foreach (var календарь in новые)
			{
				var регион = календарь.Регион?.ОКАТО ?? string.Empty;
				File.WriteAllText(Path.Combine(_папка, string.Format("{0}_{1}.json", календарь.Год, регион)), JsonConvert.SerializeObject(календарь));
				lock (_календари) Добавить(календарь);
			}
			File.WriteAllText(файл_даты, DateTime.Now.ToString("o"));
		}

		/// <summary>
		/// Признаки рабочих дней года по порядку с 1 января (рабочий = "1"); null, если календаря за год нет.
		/// </summary>
		public static bool[] Дни_года(int год)
		{
			Client.Рабочий_календарь календарь;
			lock (_календари)
				if (!_календари.TryGetValue(год, out календарь) || календарь.Дни_календаря == null) return null;
			var д = календарь.Дни_календаря;
			return new[] { д.Январь, д.Февраль, д.Март, д.Апрель, д.Май, д.Июнь, д.Июль, д.Август, д.Сентябрь, д.Октябрь, д.Ноябрь, д.Декабрь }
				.SelectMany(месяц => месяц ?? new Client.День_рабочего_календаря[0])
				.Select(день => день.рабочий == "1")
				.ToArray();
		}

		private static void Добавить(Client.Рабочий_календарь календарь)
		{
			Client.Рабочий_календарь был;
			if (календарь != null && (!_календари.TryGetValue(календарь.Год, out был) || был.Revision <= календарь.Revision))
				_календари[календарь.Год] = календарь;
		}
	}
}
