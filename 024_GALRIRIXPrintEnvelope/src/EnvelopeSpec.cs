using System;
using System.Collections;
using System.Windows.Forms;
using GALRIRIX.PrintEnvelope.CustomBlank;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Описатель стандартного или конкретного пользовательского конверта.
	/// </summary>
	public class EnvelopeSpec
	{
		private string _Name;
		/// <summary>Строковое представление параметров конверта</summary>
		public string Name
		{
			get { return _Name; }
		}

		private string _EnvelopeName;
		/// <summary>Имя формата конверта</summary>
		public string EnvelopeName
		{
			get { return _EnvelopeName; }
		}

		private EnvelopeSize _Type;
		/// <summary>Перечисление стандартных или конструкированный формат пользовательского конверта.</summary>
		public EnvelopeSize Type
		{
			get { return _Type; }
		}

		private bool _isNotify;
		/// <summary>Действительно ли это страндартное уведомление.</summary>
		public bool isNotify
		{
			get { return _isNotify; }
		}

		/// <summary>
		/// Stays -1 for hard-coded formats. Only custom blanks carry an index.
		/// </summary>
		private int _iCustomBlank = -1;
		/// <summary>Индекс пользовательского конверта<para/>
		/// Если это конверт из перечисления <see cref="Type"/> поле='-1'.</summary>
		public int iCustomBlank
		{
			get { return _iCustomBlank; }
		}

		protected EnvelopeSpec()
		{
		}

		/// <summary>Обновляет источник фоновых верхнего графического элемента для
		/// диалоговых окон настроек и параметров конверта.</summary>
		public virtual void UpdateManagerImagePath()
		{
			Settings settings = Settings.GetInstance();
			Manager blankmgr = Manager.Instance;

			// CustomEnvelopeSpec overrides this to clear the path instead.
			blankmgr.StdImgPath = settings.APathStdLbkImg;
		}

		/// <summary>Создает экземпляр стандартного внутреннего конверта</summary>
		/// <param name="aType">Перечисление стандартных или конструкированный формат пользовательского конверта.</param>
		/// <returns>Построенный экземпляр объекта</returns>
		public static EnvelopeSpec CreateHardCoded(EnvelopeSize aType)
		{
			EnvelopeSpec r = new EnvelopeSpec();
			r._Type = aType;
			r._iCustomBlank = -1;
			EnvelopeMetrics m = Factory.Metrics(r.Type);
			r._EnvelopeName = m.PaperSize.PaperName;
			// The notify flag of a hard-coded format comes from its metrics.
			r._isNotify = m.IsForm119();
			
			return r;
		}

		/// <summary>Создает экземпляр пользовательского конверта</summary>
		/// <param name="iCustomBlank">Индекс пользовательского конверта.</param>
		/// <returns></returns>
		public static EnvelopeSpec CreateStandardCustom(int iCustomBlank)
		{
			EnvelopeSpec r = new EnvelopeSpec();
			r._Type = EnvelopeSize.CustomBlank;
			r._iCustomBlank = iCustomBlank;
			// The type is always CustomBlank, so every custom index gets the same paper name.
			EnvelopeMetrics m = Factory.Metrics(r.Type);
			r._EnvelopeName = m.PaperSize.PaperName;
			// Read from the manager's current blank, so the caller must set Manager.CurrentIndex
			// to iCustomBlank first.
			r._isNotify = Manager.Instance.CurrentIsNotify;

			return r;
		}

		/// <summary>Строит свойство Name</summary>
		/// <param name="sizes"><see cref="System.Drawing.Printing.PrinterSettings"/></param>
		internal void PrepareName(IEnumerable sizes)
		{
			// Name stays null until a PrepareName overload runs, so ToString returns null before
			// that.
			_Name = UCCommons.BuildEnvelopeString(Type, sizes);
		}
		internal void PrepareName(IEnumerable sizes, bool IgnoreSize, bool FixSizeA4)
		{
			_Name = UCCommons.BuildEnvelopeString(Type, sizes, IgnoreSize, FixSizeA4);
		}

		/// <summary>Метод ToString возвращающий свойство Name</summary>
		/// <returns></returns>
		public override string ToString()
		{
			return Name;
		}

		/// <summary>Возвращает список информацию о стандартных конвертах из XML настроек</summary>
		/// <returns>Список объектов EnvelopeSpec</returns>
		internal static IList GetStandartEnvelopeParams()
		{
			Settings settings = Settings.GetInstance();
			Manager blankmgr = Manager.Instance;
			ArrayList list = new ArrayList();

			// The manager's selection is restored in finally, even if building an entry throws.
			int iCurrentIndex = blankmgr.CurrentIndex;
			try
			{
				blankmgr.CurrentIndex = -1;
				foreach (string s in settings.ListBlanks)
					if (s != null && s.Length > 0)
					{
						// Entries are integer enum values, and null or empty ones are skipped. A
						// non-numeric entry makes Convert throw FormatException.
						EnvelopeSize sb = (EnvelopeSize) Convert.ToInt32(s);
						list.Add(CreateHardCoded(sb));
					}

				// Custom entries get indices 0 to InternalContainerBlanks.Length - 1. The current
				// index is moved to each one before it is built.
				for (int x = 0; x < blankmgr.InternalContainerBlanks.Length; x++)
				{
					blankmgr.CurrentIndex = x;
					list.Add(CreateStandardCustom(x));
				}
			}
			finally
			{
				blankmgr.CurrentIndex = iCurrentIndex;
			}
			return list;
		}

		protected void SetCustomBlankIndex(int i)
		{
			_Type = EnvelopeSize.CustomBlank;
			_iCustomBlank = i;
		}
	}
}
