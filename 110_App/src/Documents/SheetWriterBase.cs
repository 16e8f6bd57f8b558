using System;
using System.Collections;
using App.Elements;
using App.Items;
using App.Resources;
using Licensing;
using Reporting;
using log4net;

namespace Documents
{
	/// <summary>
	/// Derived classes supply the known names, rendering and per-entry output; this base writes
	/// fields and bookmarks into the document at the current selection.
	/// </summary>
	public abstract class SheetWriterBase
	{
		#region Свойства и поля
		public static ILog Logger = LogManager.GetLogger(StringTable.SheetWriterLoggerName());
		/// <summary>
		/// Префикс группы
		/// </summary>
		public const string GroupPrefix = "Group.";
		/// <summary>
		/// Имя пользовательского параметра
		/// </summary>
		public const string CustomParameterName = "ПОЛЬЗОВАТЕЛЬСКИЙ_ПАРАМЕТР";
		/// <summary>
		/// Словарь настроек
		/// </summary>
		public Hashtable Entries;
		/// <summary>
		/// Filled by GroupEntries and read by SetGroupSelection; it must be created before either
		/// runs.
		/// </summary>
		private Hashtable groups;
		/// <summary>
		/// Коллекция объектов
		/// </summary>
		public ArrayList Items;
		protected SpreadsheetDocument2 Document;
		public CommandBarButtonClickHandler KeyMap;
		public CL_SettingGlobal Options;
		#endregion
		protected abstract ArrayList GetKnownNames();
		public abstract void Render();
		public abstract void ProcessEntry(string value);
		protected void ProcessSetting(BL_SettingTemplateDataContent setting, ref bool handled)
		{
			try
			{
				// Group values are marked as selected before output so the entry is written with
				// its current group state.
				if (setting.Value.StartsWith(StringTable.GroupValuePrefix()))
				{
					//Отмечаем выбранное значение группы
					SetGroupSelection(setting.Value);
				}
				ProcessEntry(setting.Value); //Выводим данные                    
				
			}
			catch (Exception ex)
			{
				Logger.Error(ex.Message, ex);
			}
		}
		protected void ProcessValue(BL_SettingTemplateDataHeader header)
		{
			try
			{
				ProcessEntry(header.Text); //Выводим данные
			}
			catch (Exception ex)
			{
				Logger.Error(ex.Message, ex);
			}
		}
		/// <summary>
		/// Вывод поля, имя и текст которого совпадают
		/// </summary>
		/// <param name="text">Данные для вывода</param>
		public void WriteText(string text)
		{
			WriteCell(text, text);
		}
		/// <summary>
		/// Вывод поля в текущую позицию
		/// </summary>
		/// <param name="name">Имя поля</param>
		/// <param name="text">Текст поля</param>
		public void WriteCell(string name, string text)
		{
			try
			{
				// The field is first added with the text, then its code is rewritten so the field
				// is named by name while showing text.
				object fieldType = SpreadsheetConstants.MergeField;
				object fieldText = text;
				object preserveFormatting = true;
				CellRecord field = Document.Selection.Fields.Add(Document.Selection.Range, ref fieldType, ref fieldText, ref preserveFormatting);
				if (field != null)
				{
					field.Code.Text = StringTable.FieldCodePrefix() + name + StringTable.FieldCodeSuffix();
					// Unlocked so the field can be updated later.
					field.Locked = false;
				}

			}
			catch (Exception ex)
			{
				Logger.Error(ex.Message, ex);
			}
		}

		/// <summary>
		/// Вставка данных с предварительной очисткой ранее созданной закладки
		/// </summary>
		/// <param name="name">Имя закладки</param>
		/// <param name="text">Данные для вывода</param>
		public void UpsertNamedRange(string name, string text)
		{
			try
			{
				object key = name;
				//Проверяем была ли добавлена эта закладка ранее
				if (Document.ActiveDocument.Bookmarks.Exists(name))
				{
					//Очищаем старый экземпляр
					Document.ActiveDocument.Bookmarks.Item(ref key).Range.Text = StringTable.EmptyText();
				}
				// Any earlier bookmark with this name is emptied first, so the new text replaces
				// rather than duplicates it.
				object range = Document.Selection.Range;
				//Создаем закладку в текущей позиции
				NamedSpan span = Document.Selection.Bookmarks.Add(GetUniqueName(name), ref range);
				Document.Selection.Bookmarks.DefaultSorting = Licensing.ValueType.ByName;
				Document.Selection.Bookmarks.ShowHidden = false;
				//Вставляем текст
				Document.Selection.Range.Text = text;
				//Выставляем границы закладки по вставленному тексту
				span.Start = Document.Selection.Range.Start;
				// The bookmark end is set from the start plus text length, so it spans exactly the
				// inserted text.
				span.End = Document.Selection.Range.Start + text.Length;

			}
			catch (Exception ex)
			{
				Logger.Error(ex.Message, ex);
			}

		}
		/// <summary>
		/// Вставка данных с созданием новой закладки в текущей позиции
		/// </summary>
		/// <param name="name">Имя закладки</param>
		/// <param name="text">Данные для вставки</param>
		public void AddNamedRange(string name, string text)
		{
			try
			{
				object range = Document.Selection.Range;
				//Создаем закладку в текущей позиции
				NamedSpan span = Document.Selection.Bookmarks.Add(GetUniqueName(name), ref range);
				Document.Selection.Bookmarks.DefaultSorting = Licensing.ValueType.ByName;
				Document.Selection.Bookmarks.ShowHidden = false;
				//Вставляем текст
				Document.Selection.Range.Text = text;
				//Выставляем границы закладки по вставленному тексту
				span.Start = Document.Selection.Range.Start;
				span.End = Document.Selection.Range.Start + text.Length;
			}
			catch (Exception ex)
			{
				Logger.Error(ex.Message, ex);
			}

		}
		public void ApplyStyle(CellStyle style, LookupResult result)
		{
			// The alignment is always set; the kind is left unchanged for any result outside the
			// three listed.
			style.Format.Alignment = AlignmentKind.Highlighted;
			switch (result)
			{
				case LookupResult.Found:
					style.Format.Kind = StyleKind.Primary;
					break;
				case LookupResult.Prefixed:
					style.Format.Kind = StyleKind.Secondary;
					break;
				case LookupResult.Unknown:
					style.Format.Kind = StyleKind.Plain;
					break;
				default:
					break;
			}
		}
		public void ApplyDefaultStyle(CellStyle style)
		{
			style.Format.Alignment = AlignmentKind.Default;
		}
		public LookupResult ClassifyName(string name)
		{
			try
			{
				if (GetKnownNames().Contains(name)) return LookupResult.Found;
				// A name starting with the prefix followed by the separator counts as fully known,
				// while the bare prefix only counts as Prefixed; this check must stay before the
				// bare-prefix one.
				if (name.StartsWith(String.Format(StringTable.PrefixedNameFormat(), ReportSettings.GetPrefix(), StringTable.PrefixedNameSeparator()))) return LookupResult.Found;
				if (name.StartsWith(ReportSettings.GetPrefix())) return LookupResult.Prefixed;
			}
			catch (Exception ex)
			{
				Logger.Error(ex.Message, ex);
			}
			// Any exception during the lookup also yields Unknown.
			return LookupResult.Unknown;
		}
		public void ApplyNameStyles()
		{
			foreach (CellRecord field in Document.ActiveDocument.Fields)
			{
				ApplyStyle(field.Code.Style, ClassifyName(WordSession.GetGroupName(field)));
			}
		}
		/// <summary>
		/// Сброс оформления полей раздела
		/// </summary>
		/// <param name="section">Раздел с полями</param>
		public void ApplyColumnStyles(TableSection section)
		{
			foreach (CellRecord field in section.Fields)
			{
				ApplyDefaultStyle(field.Code.Style);
			}
		}

		/// <summary>
		/// These overloads match handler signatures with ref flags; the flags are ignored.
		/// </summary>
		private void ApplyColumnStyles(TableSection section, ref bool handled)
		{
			ApplyColumnStyles(section);
		}

		private void ApplyColumnStyles(TableSection section, ref bool handled, ref bool cancel)
		{
			ApplyColumnStyles(section);
		}
		/// <summary>
		/// Проверяет наличие предыдущих имен закладок и генерирует новое неповторяющееся имя
		/// </summary>
		/// <param name="name">Исходное имя вставляемой закладки</param>
		/// <returns>Новое имя вставляемой закладки</returns>
		private string GetUniqueName(string name)
		{
			// Every existing bookmark whose name starts with name is counted, so "A" and "AB" both
			// count for "A"; with two matches "A" becomes "A2".
			int count = 0;
			foreach (NamedSpan item in Document.ActiveDocument.Bookmarks)
			{
				if (item.Name.StartsWith(name)) count += 1;
			}
			while (count > 0 && Document.ActiveDocument.Bookmarks.Exists(name + count)) count += 1;
			if (count == 0) return name;
			else return name + count;
		}
		public void GroupEntries()
		{
			//Помещаем объекты в вспомогательный словарь для группировки
			foreach (BL_SettingTemplateDataContent item in Entries.Values)
			{
				if (item.Value.StartsWith(StringTable.GroupValuePrefix()))
				{
					// The group key is the second dot-separated part; a value with no dot would
					// throw here.
					string[] parts = item.Value.Split('.');
					if (!groups.ContainsKey(parts[1])) groups.Add(parts[1], new ArrayList());
					(groups[parts[1]] as ArrayList).Add(item);
				}
			}
		}
		public void SetGroupSelection(string value)
		{
			//Делим значение группы по разделителю
			string[] parts = value.Split(new char[] { '.' });
			if (groups.ContainsKey(parts[1]))
			{
				foreach (BL_SettingTemplateDataContent item in (ArrayList)groups[parts[1]])
				{
					// Only the entry equal to value becomes Unset; all others in the same group
					// become Up.
					item.State = (item.Value == value) ? ButtonState.Unset : ButtonState.Up;
				}
			}
		}

		public enum LookupResult
		{
			Found,
			Prefixed,
			Unknown
		}
	}
}
