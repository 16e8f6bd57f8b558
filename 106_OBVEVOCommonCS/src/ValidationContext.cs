using System;
using System.Collections;
using System.ComponentModel;
using System.Data.SqlTypes;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace OBVEVO.Common.CS {
	/// <summary>
	/// Класс управления проверкой на корректность ввода для формы, события Validating отдельных контролов
	/// будут обработаны вызовами соответствующих процедур, добавляется так:<br/>
	/// private void TextBoxIsRequired_Validating(object sender, System.ComponentModel.CancelEventArgs e) { vc.ValidateRequired((TextBox)sender); }
	/// При нажатии кнопок вызываем процедуру выполнения всех проверок и смотрим есть ли несоответствия
	/// </summary>
	public class ValidationContext {
		/// <summary>
		/// Коллекция для хранения проверяемых контролов, закончивших проверку по факту отсутствия изменений
		/// </summary>
		protected ArrayList _controls;
		/// <summary>
		/// Экземпляр объекта ToolTip для хранения сообщений проверки
		/// </summary>
		protected ToolTip _toolTip;
		/// <summary>
		/// Экземпляр объекта Color для хранения цвета невалидных полей
		/// </summary>
		protected Color _colorBad;
		/// <summary>
		/// Класс, который проводит диагностику формы на корректность заполнения полей на ввода
		/// </summary>
		public ValidationContext() {
			Init(new ToolTip());
		}
		/// <summary>
		/// Класс, который проводит диагностику формы на корректность заполнения полей на ввода
		/// </summary>
		/// <param name="toolTip">Экземпляр используемый для показа статусов</param>
		public ValidationContext(ToolTip toolTip) {
			Init(toolTip);
		}
		private void Init(ToolTip tt) {
			// Every error found since the last StartValidation is kept here, and Validated checks
			// whether this list is empty.
			_controls = new ArrayList();
			_toolTip = tt;
			// The tooltip may be shared with the form, so any texts it already holds are removed
			// here.
			_toolTip.RemoveAll();
			_colorBad = GetBadValueColor();
			// Validation stays off until Initialize is called, so Validating events raised while
			// the form loads neither mark nor colour anything.
			_validationEnabled = false;
		}

		/// <summary>
		/// Первый контрол в списке не проверенных
		/// </summary>
		public Control FirstNotValidCtl {
			// ArrayList throws when the list is empty, so read this only when Validated is false.
			get { return _controls[0] as Control; }
		}

		#region Контрол имеющий ошибку
		/// <summary>
		/// Цвет отображается неправильных в контролах
		/// </summary>
		/// <returns></returns>
		public static Color GetBadValueColor() {
			// A sum of R+G+B above 382 (about half of 765) counts as a light window background.
			// For white (255,255,255) the result is (255,221,196), a pale red.
			Color color = Color.FromKnownColor(KnownColor.Window);
			if (color.R + color.G + color.B > 382) {
				return Color.FromArgb(color.R, (int)(color.G * 0.867), (int)(color.B * 0.77));
			}
			else {
				// On a dark background the red channel is raised by 100 and capped at 255. For
				// example, (40,40,40) becomes (140,40,40).
				int r = color.R + 100;
				if (r > 255) r = 255;
				return Color.FromArgb(r, color.G, color.B);
			}
		}

		/// <summary>
		/// Получить список контролов, в которых была найдена ошибка, в виде строки
		/// </summary>
		/// <param name="CtlTab">Отступ перед именем контрола</param>
		/// <param name="ParentTab">Отступ перед именем родителя контрола</param>
		/// <returns>Список контролов с ошибкой</returns>
		public virtual string GetNotValidCtlNameList(string CtlTab, string ParentTab) {
			StringBuilder ErrCtlNameList = new StringBuilder();
			foreach (Control ctl in _controls) {
				if (ctl.Tag != null) {
					// ctl.Parent must be non-null for every marked control that has a Tag.
					string ParentTag = ctl.Parent.Tag == null ? "" : ctl.Parent.Tag.ToString();
					// The parent header is written only if its text does not already appear
					// somewhere in the output. Controls that share a parent are grouped under one
					// header, but a tag that is a substring of earlier text also suppresses the
					// header.
					if ((ErrCtlNameList.ToString().IndexOf(ParentTag) < 0) && (ParentTag != ""))
						ErrCtlNameList.Append(ParentTab + ParentTag + ":\n");
					ErrCtlNameList.Append(CtlTab + ctl.Tag.ToString() + "\n");
				}
			}
			return ErrCtlNameList.ToString();
		}
		#endregion

		#region Работа с валидацией дат в MaskedTextBox

		public const string EMPTY_MASKED_DATE = "  .  .";
		/// <summary>
		/// Проверка MaskedTextBox на валидную дату, формата dd.MM.yyyy, в этой маске. 
		/// Паттерн нужно выбрать таким, когда Mask = "90.90.0000;0; "
		/// </summary>
		/// <param name="mtb"></param>
		/// <returns></returns>
		public static bool DateIsValid(MaskedTextBox mtb, bool notShort = false) {
			// An empty mask renders as EMPTY_MASKED_DATE, so that value is treated as no date at
			// all.
			if (string.IsNullOrEmpty(mtb.Text) || mtb.Text == EMPTY_MASKED_DATE) return false;
			return DateIsValid(mtb.Text, notShort);
		}

		/// <summary>
		/// Проверка, что строка это дата в формате "d.M.yyyy" или "d.M.yy"
		/// </summary>
		/// <param name="dateStr"></param>
		/// <returns></returns>
		public static bool DateIsValid(string dateStr, bool notShort = false) {
			// When notShort is true, two-digit years are refused. Day and month may have one or
			// two digits, and the invariant culture keeps "." as the only separator.
			string[] formats = notShort ? new[] {"d.M.yyyy"} : new[] {"d.M.yyyy", "d.M.yy"};
			DateTime date = default(DateTime);
			return DateTime.TryParseExact(dateStr, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, out date);
		}
		#endregion

		#region Установка и получение статуса валидации
		/// <summary>
		/// Признак того, что идет простая загрузка формы и проверку можно пропустить, даже если вызван метод Validate
		/// </summary>
		protected bool _validationEnabled;
		/// <summary>
		/// Ввод данных в контролы можно обрабатывать
		/// </summary>
		public void Initialize() { _validationEnabled = true; }

		#endregion
		#region Проверка для кнопок "ОК" и "Применить"
		/// <summary>
		/// Процедура включает в себя стирание всех ошибок проверки, и назначение исходного цвета
		/// </summary>
		public void StartValidation() {
			// Colours are restored first, because ClearErrors walks the list before emptying it.
			// Only then are the tooltips dropped.
			ClearErrors();
			_toolTip.RemoveAll();
		}

		/// <summary>
		/// Было ли успешно пройдена проверка
		/// </summary>
		public bool Validated { get { return _controls.Count == 0; } }

		/// <summary>
		/// Сбрасывает записанные ошибки
		/// </summary>
		private void ClearErrors() {
			foreach (Control ctl in _controls)
				MarkValid(ctl);
			_controls.Clear();
		}

		/// <summary>
		/// Установка выбранного цвета для контрола
		/// </summary>
		/// <param name="ctl"></param>
		private void SetColorControl(Control ctl) {
			SetColorControl(ctl, true);
		}
		private void SetColorControl(Control ctl, bool convertToWindows) {
			// Disabled and read-only text boxes always get the plain control colour, whether the
			// request was for error or valid.
			if (!ctl.Enabled || ctl is TextBoxBase && ((TextBoxBase) ctl).ReadOnly) {
				ctl.BackColor = Color.FromKnownColor(KnownColor.Control);
				return;
			}
			var white = Color.FromKnownColor(KnownColor.Window);
			// The match is on the exact runtime type name, so a subclass with another name is
			// never recoloured.
			string typeName = ctl.GetType().Name;
			switch (typeName) {
				case "TextBox":
				case "ListBox":
				case "ComboBox":
				case "CheckedListBox":
				case "SmartCheckedListBox":
				case "CurrencyTextBox":
				case "MaskedTextBox":
					ctl.BackColor = convertToWindows ? white : _colorBad;
					return;
			}
		}
		#endregion

		#region Общие процедуры для проверки ввода
		/// <summary>
		/// Зафиксировать ошибки ввода для одного поля, дополнить ToolTip и цвет проверенного контрола в соответствии с состоянием
		/// </summary>
		/// <param name="ctl">Контрол с ошибкой ввода</param>
		/// <param name="message">Сообщение об ошибке</param>
		public virtual void MarkError(Control ctl, string message) {
			if (!_validationEnabled) return;
			// A control is not checked for duplicates, so it can appear here more than once.
			_controls.Add(ctl);
			SetColorControl(ctl, false);
			// The tooltip keeps the message until StartValidation removes all tooltips, even after
			// MarkValid.
			_toolTip.SetToolTip(ctl, message);
		}

		/// <summary>
		/// Зафиксировать корректность ввода для одного поля, дополнить ToolTip и цвет проверенного контрола в соответствии с состоянием
		/// </summary>
		/// <param name="ctl"></param>
		public virtual void MarkValid(Control ctl) {
			if (!_validationEnabled) return;
			SetColorControl(ctl);
		}
		#endregion

		#region Специализированные процедуры для проверки ввода
		/// <summary>
		/// Обобщенная проверка на ошибку, с указанием разработчика проверки ошибки
		/// </summary>
		/// <param name="ctl">Контрол с ошибкой ввода</param>
		/// <param name="okInvalid">Проверка текста контрола, компаратор</param>
		/// <param name="message">Сообщение об ошибке</param>
		public virtual void ValidateIf(Control ctl, bool okInvalid, string message) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			// okInvalid is true when the value is wrong, and then the error is marked. A false
			// value marks nothing and does not reset the colour.
			if (okInvalid) {
				this.MarkError(ctl, message);
			}
		}

		/// <summary>
		/// Проверка не пустое ли поле
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateRequired(Control ctl) {
			ValidateRequired(ctl, -1);
		}
		public virtual void ValidateRequiredEnglish(Control ctl) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			if (ctl.Text.Trim() == String.Empty) {
				this.MarkError(ctl, "The field can not be empty.");
				return;
			}
		}
		/// <summary>
		/// Проверка контрола на непросутость текста в поле и, дополнительно, имеет ли поле определённое растояние
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		/// <param name="minWidth">Минимальное растояние, для заполнения поля</param>
		public virtual void ValidateRequired(Control ctl, int minWidth) {
			// >>если не включена проверка выходим 
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			// The empty-mask text counts as empty, so a required masked date field with nothing
			// typed fails here.
			if (ctl.Text.Trim() == String.Empty || ctl.Text == EMPTY_MASKED_DATE) {
				this.MarkError(ctl, "Поле не может быть пустым");
				return;
			}
			// Length is measured on the untrimmed text, so surrounding spaces count toward
			// minWidth.
			if (minWidth > 0 && ctl.Text.Length < minWidth) {
				this.MarkError(ctl, string.Format("Значение слишком мало — минимум {0} символов", minWidth));
				return;
			}
			//	all ok message
			this.MarkValid(ctl);
		}

		/// <summary>
		/// Проверка регулярное выражения для контрола
		/// </summary>
		/// <param name="ctl"></param>
		/// <param name="pattern"></param>
		/// <param name="message"></param>
		public virtual void ValidateRegEx(Control ctl, string pattern, string message) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			// An empty field passes every pattern check here, so required checks must come from
			// ValidateRequired.
			if (ctl.Text == string.Empty)
				return;
			Regex rx = new Regex(pattern);
			if (rx.IsMatch(ctl.Text))
				return;
			this.MarkError(ctl, message);
		}

		/// <summary>
		/// Проверка, что в поле введено целое число
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateInteger(Control ctl) {
			ValidateInteger(ctl, Int32.MinValue, Int32.MaxValue);
		}

		/// <summary>
		/// Проверка, что в поле введено целое число, с указанием диапозона
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		/// <param name="minValue">Минимальное значение</param>
		/// <param name="maxValue">Максимальное значение</param>
		public virtual void ValidateInteger(Control ctl, int minValue, int maxValue) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			// An empty field is skipped, and unlike ValidateRequired it is not marked valid here.
			if (ctl.Text == String.Empty) { return; }
			int val;
			try {
				val = int.Parse(ctl.Text);
			} catch {
				//ArgumentException,ArgumentNullException, FormatException, OverflowException types
				this.MarkError(ctl, "Введенное значение не является числом");
				return;
			}
			// Int32.MinValue and Int32.MaxValue mean no bound, so they cannot be used as real
			// limits. The same sentinel rule applies in the decimal, double, percent, currency and
			// date overloads below.
			if (((minValue != Int32.MinValue) && val < minValue) || ((maxValue != Int32.MaxValue) && val > maxValue)) {
				string message = String.Empty;
				if ((minValue != Int32.MinValue) && (maxValue != Int32.MaxValue)) {
					message = String.Format("Значение должно быть в диапазоне: {0} .. {1}", minValue, maxValue);
				} else if (minValue != Int32.MinValue) {
					message = String.Format("Неверное значение. Минимальное значение: {0}", minValue);
				} else if (maxValue != Int32.MaxValue) {
					message = String.Format("Неверное значение. Максимальное значение: {0}", maxValue);
				}
				this.MarkError(ctl, message);
				return;
			}
		}

		/// <summary>
		/// Проверка, что в поле введено десятичное число
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateDecimal(Control ctl) {
			ValidateDecimal(ctl, Decimal.MinValue, Decimal.MaxValue);
		}

		/// <summary>
		/// Проверка, что в поле введено десятичное число, с указанием диапозона
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		/// <param name="minValue">Минимальное значение</param>
		/// <param name="maxValue">Максимальное значение</param>
		public virtual void ValidateDecimal(Control ctl, decimal minValue, decimal maxValue) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			if (ctl.Text == String.Empty) return;
			// This pre-check runs before decimal.Parse, so text must pass both to count as a
			// number.
			if (!StringUtil.IsNumeric(ctl.Text)) {
				this.MarkError(ctl, "Введенное значение не является числом");
				return;
			}
			decimal val;
			try {
				val = decimal.Parse(ctl.Text);
			} catch {
				//ArgumentException,ArgumentNullException, FormatException, OverflowException types
				this.MarkError(ctl, "Введенное значение не является числом");
				return;
			}
			if ((minValue != decimal.MinValue && val < minValue) || (maxValue != decimal.MaxValue && val > maxValue)) {
				string message = String.Empty;
				if ((minValue != decimal.MinValue) && (maxValue != decimal.MaxValue)) {
					message = string.Format("Значение поля должно быть между {0} .. {1}", minValue, maxValue);
				} else if (minValue != decimal.MinValue) {
					message = string.Format("Слишком маленькое значение. Значение должно быть больше или равно {0}", minValue);
				} else if (maxValue != decimal.MaxValue) {
					message = string.Format("Слишком большое значение. Значение должно быть меньше или равно {0}", maxValue);
				}
				this.MarkError(ctl, message);
				return;
			}
		}

		/// <summary>
		/// Проверка, что в поле введено вещественное число
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateDouble(Control ctl) {
			ValidateDouble(ctl, Double.MinValue, Double.MaxValue);
		}

		/// <summary>
		/// Проверка, что в поле введено вещественное число, с указанием диапозона
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		/// <param name="minValue">Минимальное значение</param>
		/// <param name="maxValue">Максимальное значение</param>
		public virtual void ValidateDouble(Control ctl, double minValue, double maxValue) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			if (ctl.Text == String.Empty) return;
			if (!StringUtil.IsNumeric(ctl.Text)) {
				this.MarkError(ctl, "Введенное значение не является числом");
				return;
			}
			double val;
			try {
				val = Double.Parse(ctl.Text);
			} catch {
				//ArgumentException,ArgumentNullException, FormatException, OverflowException types
				this.MarkError(ctl, "Введенное значение не является числом");
				return;
			}
			if ((minValue != double.MinValue && val < minValue) || (maxValue != double.MaxValue && val > maxValue)) {
				string message = String.Empty;
				if ((minValue != double.MinValue) && (maxValue != double.MaxValue)) {
					message = string.Format("Значение поля должно быть между {0} .. {1}", minValue, maxValue);
				} else if (minValue != double.MinValue) {
					message = string.Format("Слишком маленькое значение. Значение должно быть больше или равно {0}", minValue);
				} else if (maxValue != double.MaxValue) {
					message = string.Format("Слишком большое значение. Значение должно быть меньше или равно {0}", maxValue);
				}
				this.MarkError(ctl, message);
				return;
			}
		}

		/// <summary>
		/// Проверка, что в поле введен процент
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidatePercent(Control ctl) {
			// The pattern allows up to four integer digits, an optional comma with one or two
			// decimals, and an optional trailing %. For example, "12,5%" passes and "12.5" fails.
			ValidateRegEx(ctl, @"^\d{1,4}(\,\d{1,2})?\%?$", "Введенное число не является процентом");
		}

		/// <summary>
		/// Проверка, что в поле введен процент, с указанием диапозона
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		/// <param name="minValue">Минимальное значение</param>
		/// <param name="maxValue">Максимальное значение</param>
		public virtual void ValidatePercent(Control ctl, decimal minValue, decimal maxValue) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			if (ctl.Text == String.Empty) return;
			// The same pattern as ValidatePercent is used, so the range is checked only on text it
			// accepts.
			Regex rx = new Regex(@"^\d{1,4}(\,\d{1,2})?\%?$");
			if (!rx.IsMatch(ctl.Text)) {
				this.MarkError(ctl, "Введенное число не является процентом");
				return;
			}
			decimal val;
			try {
				val = StringUtil.ParsePercent(ctl.Text);
			} catch {
				//ArgumentException,ArgumentNullException, FormatException, OverflowException types
				this.MarkError(ctl, "Введенное число не является процентом");
				return;
			}
			if (((minValue != decimal.MinValue) && val < minValue) || ((maxValue != decimal.MaxValue) && val > maxValue)) {
				string message = String.Empty;
				if ((minValue != decimal.MinValue) && (maxValue != decimal.MaxValue)) {
					message = string.Format("Значение поля должно быть между {0} .. {1}", minValue, maxValue);
				} else if (minValue != decimal.MinValue) {
					message = string.Format("Слишком маленькое значение. Значение должно быть больше или равно {0}", minValue);
				} else if (maxValue != decimal.MaxValue) {
					message = string.Format("Слишком большое значение. Значение должно быть меньше или равно {0}", maxValue);
				}
				this.MarkError(ctl, message);
				return;
			}
		}

		/// <summary>
		/// Проверка, что в поле введена денежная сумма
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateCurrency(Control ctl) {
			ValidateCurrency(ctl, Double.MinValue, Double.MaxValue);
		}

		/// <summary>
		/// Проверка, что в поле введена денежная сумма
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateCurrencyEnglish(Control ctl) {
			if (!_validationEnabled)
				return;

			if (!ctl.Enabled)
				return;

			if (ctl.Text == String.Empty)
				return;

			if (!StringUtil.IsCurrency(ctl.Text))
				this.MarkError(ctl, "Entry isn`t a currency");
		}

		/// <summary>
		/// Проверка, что в поле введена денежная сумма. С проверкой на диапазон.
		/// </summary>
		/// <param name="ctl"></param>
		/// <param name="minvalue"></param>
		/// <param name="maxvalue"></param>
		public virtual void ValidateCurrency(Control ctl, double minvalue = double.MinValue, double maxvalue = double.MaxValue) {
			// This overload does not test _validationEnabled or Enabled itself. It relies on
			// MarkError and MarkValid returning early while validation is off.
			if (ctl.Text == string.Empty) {
				MarkValid(ctl);
				return;
			}

			if (!StringUtil.IsCurrency(ctl.Text)) {
				this.MarkError(ctl, "Введенное значение не является числом");
				return;
			}
			double val;
			try {
				val = double.Parse(ctl.Text, NumberStyles.Currency);
			} catch {
				//ArgumentException,ArgumentNullException, FormatException, OverflowException types
				this.MarkError(ctl, "Введенное значение не является числом");
				return;
			}
			// The limit keeps 12 integer digits. A value such as 1e12 is rejected before it
			// reaches the decimal conversion.
			if (Math.Abs(val) > 9.9999999999999e11) {
				//12 знаков до и 2 после точки
				this.MarkError(ctl, "Введенное значение слишком мало или слишком велико");
				return;
			}
			decimal v = Convert.ToDecimal(val);
			// The fractional part is taken from the absolute value so the sign does not matter.
			// For 12.345 the fraction is 0.345, and 34.5 minus 34 leaves 0.5, so more than two
			// decimals are refused.
			decimal frac = Math.Abs(v) - Convert.ToDecimal(Math.Floor(Convert.ToDouble(Math.Abs(v))));
			if ((frac * 100) - Math.Floor(frac * 100) > 0) {
				this.MarkError(ctl, "Введенное значение не является суммой");
				return;
			}
			if ((((minvalue != double.MinValue) && val < minvalue) || ((maxvalue != double.MaxValue) && val > maxvalue))) {
				string message = String.Empty;
				// Reversed bounds give a generic message instead of a range.
				if (maxvalue < minvalue)
					message = "Неверное значение";
				else if ((minvalue != double.MinValue) && (maxvalue != double.MaxValue)) {
					message = "Значение поля должно быть между " + StringUtil.FormatCurrency(minvalue) + " .. " + StringUtil.FormatCurrency(maxvalue);
				} else if (minvalue != double.MinValue) {
					message = "Слишком маленькое значение. Значение должно быть больше или равно " + StringUtil.FormatCurrency(minvalue);
				} else if (maxvalue != double.MaxValue) {
					message = "Слишком большое значение. Значение должно быть меньше или равно " + StringUtil.FormatCurrency(maxvalue);
				}
				this.MarkError(ctl, message);
				return;
			} else {
				MarkValid(ctl);
			}
		}

		/// <summary>
		/// Проверка, что в поле введена дата, формат проверяемой даты - d.M.yyyy/d.M.yy/d.M
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateDate(Control ctl) {
			// The SqlDateTime limits are never equal to DateTime.MinValue or MaxValue, so both
			// bounds are always checked and reported as a range.
			ValidateDate(ctl, SqlDateTime.MinValue.Value, SqlDateTime.MaxValue.Value);
		}

		/// <summary>
		/// Проверка, что в контроле, содержащем стиль input ввода даты, корректно введена дата
		/// </summary>
		/// <param name="mtb"></param>
		/// <param name="notShort">Не позволять короткий ввод даты</param>
		public void ValidateDate(MaskedTextBox mtb, bool notShort = false) {
			// An empty or blank masked date is accepted and recoloured as valid.
			if (string.IsNullOrEmpty(mtb.Text) || mtb.Text == EMPTY_MASKED_DATE) {
				MarkValid(mtb);
				return;
			}
			if (DateIsValid(mtb, notShort)) {
				MarkValid(mtb);
				return;
			}
			MarkError(mtb, "Неправильный формат даты — используйте формат ДД.ММ.ГГГГ или ДД.ММ.ГГ или ДД.ММ");
		}

		public void ValidateDateMin(MaskedTextBox mtb, DateTime minDateValue, string msg = "") {
			// Unlike ValidateDate, an empty mask fails DateIsValid here and is marked as a format
			// error. Short years are always allowed.
			if (DateIsValid(mtb)) {
				// The same formats as DateIsValid are used, so parsing cannot fail after that
				// check.
				if (DateTime.ParseExact(mtb.Text, new[] { "d.M.yyyy", "d.M.yy" }, CultureInfo.InvariantCulture, DateTimeStyles.None) < minDateValue) {
					// A custom msg replaces the default text only for the range error, not for the
					// format error.
					if (string.IsNullOrEmpty(msg)) msg = $"Дата должна быть позже, чем {minDateValue.ToShortDateString()}";
					MarkError(mtb, msg);
					return;
				}
				MarkValid(mtb);
				return;
			}
			MarkError(mtb, "Неправильный формат даты — используйте формат ДД.ММ.ГГГГ или ДД.ММ.ГГ или ДД.ММ");
		}
		public void ValidateDateMax(MaskedTextBox mtb, DateTime maxDateValue, string msg = "") {
			if (DateIsValid(mtb)) {
				if (DateTime.ParseExact(mtb.Text, new[] { "d.M.yyyy", "d.M.yy" }, CultureInfo.InvariantCulture, DateTimeStyles.None) > maxDateValue) {
					if (string.IsNullOrEmpty(msg)) msg = $"Дата должна быть раньше, чем {maxDateValue.ToShortDateString()}";
					MarkError(mtb, msg);
					return;
				}
				MarkValid(mtb);
				return;
			}
			MarkError(mtb, "Неправильный формат даты — используйте формат ДД.ММ.ГГГГ или ДД.ММ.ГГ или ДД.ММ");
		}

		/// <summary>
		/// Проверка, что в поле введена дата, в заданом диапазоне, формат проверяемой даты - d.M.yyyy/d.M.yy/d.M
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		/// <param name="minValue">Минимальное значение</param>
		/// <param name="maxValue">Максимальное значение</param>
		public virtual void ValidateDate(Control ctl, DateTime minValue, DateTime maxValue) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			if (ctl.Text == String.Empty) return;
			DateTime val;
			try {
				val = StringUtil.ParseDate(ctl.Text, false);
			} catch (FormatException) {
				this.MarkError(ctl, "Неправильный формат даты — используйте формат ДД.ММ.ГГГГ или ДД.ММ.ГГ");
				return;
			}
			// The bounds are inclusive, so a date equal to minValue or maxValue passes.
			if (((minValue != DateTime.MinValue) && val < minValue) || ((maxValue != DateTime.MaxValue) && val > maxValue)) {
				string message = String.Empty;
				if ((minValue != DateTime.MinValue) && (maxValue != DateTime.MaxValue)) {
					message = "Значение поля должно быть между " + StringUtil.FormatDate(minValue) + " .. " + StringUtil.FormatDate(maxValue);
				} else if (minValue != DateTime.MinValue) {
					message = "Слишком маленькое значение. Значение должно быть больше или равно " + StringUtil.FormatDate(minValue);
				} else if (maxValue != DateTime.MaxValue) {
					message = "Слишком большое значение. Значение должно быть меньше или равно " + StringUtil.FormatDate(maxValue);
				}
				this.MarkError(ctl, message);
				return;
			}
		}

		/// <summary>
		/// Проверка, что в поле введена меньшая дата, чем следующее поле с датой, формат проверяемой даты - d.M.yyyy/d.M.yy/d.M
		/// </summary>
		/// <param name="start">Контрол для проверки</param>
		/// <param name="finish">Контрол с максимальной датой</param>
		public virtual void ValidateCompareDate(Control start, Control finish, string message) {
			if (!_validationEnabled) return;
			if (!start.Enabled) return;
			if (!finish.Enabled) return;
			if (start.Text == null || start.Text.Length == 0) return;
			if (finish.Text == null || finish.Text.Length == 0) return;
			// Both texts must be dates before comparing, otherwise nothing is marked. The format
			// check is left to ValidateDate.
			if (StringUtil.IsDate(start.Text) && StringUtil.IsDate(finish.Text)) {
				DateTime dateStart = DateTime.Parse(start.Text);
				DateTime dateFinish = DateTime.Parse(finish.Text);
				// Equal dates also fail, because the start must be strictly earlier than the
				// finish.
				if (dateStart >= dateFinish) {
					// Both controls are marked, so the same pair adds two entries to the error
					// list.
					this.MarkError(start, message);
					this.MarkError(finish, message);
				}
			}
		}

		/// <summary>
		/// Проверка, что в поле введено время, формат проверяемого времени - HH:mm:ss
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateTime(Control ctl) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			if (ctl.Text == String.Empty) return;
			if (StringUtil.IsTime(ctl.Text, true))
				return;
			// The current time is shown in the current culture's short pattern as an example of
			// what to type.
			this.MarkError(ctl, String.Format("Неправильный формат времени — используйте формат {0} ({1})",
				DateTime.Now.ToShortTimeString(), System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern));
		}

		/// <summary>
		/// Проверка, что в поле введен номер телефона, формат проверяемого номера - ((\(\d{3}\) ?)|(\d{3}-))?\d{3}-\d{4}
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidatePhone(Control ctl) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			if (ctl.Text == String.Empty) return;
			// The pattern is not anchored, so any text containing a matching fragment passes.
			Regex rx = new Regex(@"((\(\d{3}\) ?)|(\d{3}-))?\d{3}-\d{4}");
			if (rx.IsMatch(ctl.Text))
				return;
			this.MarkError(ctl, "Неправильный формат телефонного номера");
		}

		/// <summary>
		/// Проверка, что в поле введен ИНН, формат проверяемого ИНН - ^\d{10}$ или ^F\d{10}$ или ^\d{12}$
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateINN(Control ctl) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			if (ctl.Text == String.Empty) return;
			// Only two checksum branches follow. After the F is removed, the remaining 10 digits
			// use the 10-digit branch.
			Regex rx = new Regex(@"(^\d{10}$)|(^F\d{10}$)|(^\d{12}$)");
			if (!rx.IsMatch(ctl.Text)) {
				this.MarkError(ctl, "Неправильный формат ИНН - введите 10 или 12 цифр");
				return;
			}
			string inn = ctl.Text;
			if (inn.StartsWith("F")) inn = StringUtil.Mid(inn, 2);
			int sum;
			if (inn.Length == 10) {
				// The first nine digits are multiplied by these weights, and the sum modulo 11,
				// then modulo 10, must equal the tenth digit.
				int[] iAdd = { 2, 4, 10, 3, 5, 9, 4, 6, 8 };
				sum = 0;
				for (int i = 1; i <= 9; i++) {
					sum += int.Parse(StringUtil.Mid(inn, i, 1)) * iAdd[i - 1];
				}
				// Reducing modulo 10 turns a remainder of 10 into check digit 0.
				sum = (sum % 11) % 10;
				if (sum.ToString() != StringUtil.Right(inn, 1)) {
					this.MarkError(ctl, "Неправильный формат ИНН - контрольное число неверно");
					return;
				}
			} else if (inn.Length == 12) {
				// The 12-digit form has two check digits. The first ten digits give the 11th, and
				// the first eleven give the 12th, each by the same mod 11 then mod 10 rule.
				int[] iAdd11 = { 7, 2, 4, 10, 3, 5, 9, 4, 6, 8 };
				sum = 0;
				for (int i = 1; i <= 10; i++) {
					sum += int.Parse(StringUtil.Mid(inn, i, 1)) * iAdd11[i - 1];
				}
				sum = (sum % 11) % 10;
				if (sum.ToString() != StringUtil.Mid(inn, 11, 1)) {
					this.MarkError(ctl, "Неправильный формат ИНН - контрольное число неверно");
					return;
				}
				int[] iAdd12 = { 3, 7, 2, 4, 10, 3, 5, 9, 4, 6, 8 };
				sum = 0;
				for (int i = 1; i <= 11; i++) {
					sum += int.Parse(StringUtil.Mid(inn, i, 1)) * iAdd12[i - 1];
				}
				sum = (sum % 11) % 10;
				if (sum.ToString() != StringUtil.Right(inn, 1)) {
					this.MarkError(ctl, "Неправильный формат ИНН - контрольное число неверно");
					return;
				}
			}
		}

		/// <summary>
		/// Проверка, что в поле введен СНИЛС ПФР, формат проверяемого СНИЛС - ^\d{11}$
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateSNILS(Control ctl) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			if (ctl.Text == String.Empty) return;
			string snils = ctl.Text;
			// The 11-digit form and the dashed form "123-456-789 01" are both accepted.
			Regex rx = new Regex(@"(^\d{11}$)|(^\d{3}-\d{3}-\d{3} \d{2}$)");
			if (!rx.IsMatch(snils)) {
				this.MarkError(ctl, "Неправильный формат СНИЛС ПФР");
				return;
			}
			// Separators are removed so that only the 11 digits reach long.Parse.
			if (snils.Length > 11) snils = snils.Replace("-", "").Replace(" ", "");
			// Numbers up to 1001998 skip the checksum entirely and are accepted once the format
			// matches.
			if (long.Parse(snils) > 1001998L) {
				// The last two digits are the check value, and the other nine are weighted by
				// position counted from the right.
				int length = snils.Length - 2;
				int iCheck = StringUtil.ParseInt(StringUtil.Right(snils, 2));
				snils = StringUtil.Left(snils, length);

				int iSummator = 0;
				for (int i = 1; i <= length; i++) {
					// The rightmost of the nine digits gets weight 1 and the leftmost gets weight
					// 9.
					iSummator += i * StringUtil.ParseInt(snils.Substring(length - i, 1));
				}

				// The sum is taken modulo 101, and a result of 100 is treated as check value 00.
				iSummator %= 101;
				if (iSummator == 100) {
					iSummator = 0;
				}
				if (iSummator != iCheck) {
					this.MarkError(ctl, "Неверный СНИЛС ПФР");
					return;
				}
			}
		}

		/// <summary>
		/// Проверка, что в поле введен ОГРН, формат проверяемого ОГРН - ^\d{13}$
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateOGRN(Control ctl) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			if (ctl.Text == String.Empty) return;
			Regex rx = new Regex(@"^\d{13}$");
			if (!rx.IsMatch(ctl.Text)) {
				this.MarkError(ctl, "Неправильный формат ОГРН - введите 13 цифр");
				return;
			}
			string snils = ctl.Text;
			// The first 12 digits as a whole number, modulo 11 and then modulo 10, must equal the
			// 13th digit. long is needed because 12 digits overflow int.
			int iCheck = (int)(long.Parse(StringUtil.Left(snils, 12)) % 11);
			iCheck = iCheck % 10;
			if (int.Parse(StringUtil.Right(snils, 1)) != iCheck) {
				this.MarkError(ctl, "Неправильный ОГРН - контрольное число неверно");
				return;
			}
		}

		/// <summary>
		/// Проверка строкового значения на корректность формата ОГРН 
		/// </summary>
		/// <param name="ogrn"></param>
		/// <returns></returns>
		public bool ValidateOGRN(string ogrn) {
			if (string.IsNullOrEmpty(ogrn)) return false;
			if (ogrn.Length != 13 || !Regex.IsMatch(ogrn, @"^\d{13}$")) return false;
			// The same rule as the control overload, returning a result instead of marking the
			// field.
			int stub = (int)(long.Parse(StringUtil.Left(ogrn, 12)) % 11);
			stub = stub % 10;
			if (int.Parse(StringUtil.Right(ogrn, 1)) != stub)
				return false;
			return true;
		}

		/// <summary>
		/// Проверка, что в поле введен почтовый индекс, формат проверяемого индекса - ^\d{6}$
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidatePostIndex(Control ctl) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			string regex_str = @"^\d{6}$";
			// A minimum between 0 and 6 allows shorter indexes, down to that many digits. Any
			// other value falls back to exactly six digits.
			if((m_StaticPostIndexMinCountDigits >= 0) && (m_StaticPostIndexMinCountDigits <= 6))
				regex_str = @"^\d{" + m_StaticPostIndexMinCountDigits.ToString() + ",6}$";
			ValidateRegEx(ctl, regex_str, "Введенное значение не является почтовым индексом");
		}

		/// <summary>
		/// Минимально количество цифр в индексе
		/// </summary>
		public static int m_StaticPostIndexMinCountDigits = 6;

		/// <summary>
		/// Проверка, что в поле введен банковский счет, формат проверяемого аккаунта - ^\d{20}$
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateBankAccount(Control ctl) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			ValidateRegEx(ctl, @"^\d{20}$", "Введенное значение не является номером банковского счета");
		}

		/// <summary>
		/// Проверка, что в поле введена серия паспорта, формат проверяемой серии - ^\d{4}$
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidatePassportSeries(Control ctl) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			ValidateRegEx(ctl, @"^\d{4}$", "Введенное значение не является серией паспорта — используйте формат 1234");
		}

		/// <summary>
		/// Проверка, что в поле введен номер паспорта, формат проверяемой серии - ^\d{6}$
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidatePassportNumber(Control ctl) {
			if (!_validationEnabled) return;
			if (!ctl.Enabled) return;
			ValidateRegEx(ctl, @"^\d{6}$", "Введенное значение не является номером паспорта — используйте формат 123456");
		}

		/// <summary>
		/// Проверка, что указанный файл существует
		/// </summary>
		/// <param name="ctl">Контрол для проверки</param>
		public virtual void ValidateFileNameEnglish(Control ctl, string filename) {
			if (!_validationEnabled)
				return;

			if (!ctl.Enabled)
				return;

			// Only filename is checked, not the text of ctl, and the control is never marked valid
			// here.
			if (!File.Exists(filename))
				this.MarkError(ctl, "File doesn`t exist.");
		}

		#endregion
	}
}
