using System;
using App.Resources;
using Contracts;

namespace App.Csv
{
	/// <summary>
	/// Класс, реализующий абстрактный шаблон записи
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public abstract class LedgerEntry : IRowInfo, ICloneable
	{
		private string path;
		private string item;
		private double factor;
		private double value;
		private string subvalue;
		private string valuetype;

		/// <summary>
		/// Вид содержимого записи
		/// </summary>
		public abstract ContentKind Kind { get; }

		/// <summary>
		/// Инициализирует абстрактное базовое значение класса LedgerEntry
		/// </summary>
		public LedgerEntry() : this(string.Empty, string.Empty, 0d){}

		/// <summary>
		/// Инициализирует абстрактное базовое значение класса LedgerEntry
		/// </summary>
		/// <param name="value1">Первое значение</param>
		/// <param name="value2">Второе значение</param>
		public LedgerEntry(string value1, string value2) : this(value1, value2, 0d){}

        /// <summary>
        /// Инициализирует абстрактное базовое значение класса LedgerEntry
        /// </summary>
        /// <param name="value1">Первое значение</param>
        /// <param name="value2">Второе значение</param>
        /// <param name="factor">Множитель</param>
		public LedgerEntry(string value1, string value2, double factor)
		{
			item   = value1;
			path   = value2;
			this.factor = factor;
		}

        /// <summary>
        /// Первое значение
        /// </summary>
		public string Key
		{
			get { return item; }
		}

        /// <summary>
        /// Установка первого значения
        /// </summary>
        /// <param name="value">Значение для установки</param>
		public void SetName(string value)
		{
            if (value == null)
            {
                // Null is refused so that Key is never null once set. An empty string is accepted.
                throw new NullReferenceException(StringTable.NameNullError());
            }
            item = value;
		}

        /// <summary>
        /// Второе значение
        /// </summary>
        public string Label
		{
			get { return path; }
		}

        /// <summary>
        /// Установка второго значения
        /// </summary>
        /// <param name="value">Значение для установки</param>
        public void SetCode(string value)
		{
            if (value == null)
            {
                throw new NullReferenceException(StringTable.CodeNullError(), new ArgumentNullException(StringTable.ArgumentNullText()));
            }
            path = value;
		}

        /// <summary>
        /// Множитель
        /// </summary>
        public double Weight
        {
            get { return factor; }
        }

        /// <summary>
        /// Установка множителя
        /// </summary>
        /// <param name="value">Значение для установки</param>
        public void SetAmount(double value)
        {
            factor = value;
        }

        /// <summary>
        /// Числовое значение записи
        /// </summary>
        public virtual double Height
        {
            get { return this.value; }
        }

        /// <summary>
        /// Установка числового значения
        /// </summary>
        /// <param name="value">Значение для установки</param>
        public virtual void SetBalance(double value)
        {
            this.value = value;
        }

        /// <summary>
        /// Производит поверхностное клонирование записи
        /// </summary>
        /// <returns>Копия записи</returns>
        public object Clone()
        {
            // A shallow copy: string and reference fields are shared with the original.
            return MemberwiseClone();
        }

        /// <summary>
        /// Код записи
        /// </summary>
        public virtual string Code
        {
            get { return subvalue; }
        }

        /// <summary>
        /// Установка кода записи
        /// </summary>
        /// <param name="name">Значение для установки</param>
        public virtual void SetCategory(string name)
        {
            subvalue = name;
        }

        /// <summary>
        /// Дополнительное значение
        /// </summary>
        public string Tag
        {
            get { return valuetype; }
        }

        /// <summary>
        /// Установка дополнительного значения
        /// </summary>
        /// <param name="value">Значение для установки</param>
        public void SetComment(string value)
        {
            valuetype = value;
        }
    }
}

namespace App.Processing
{
    /// <summary>
    /// Запись с единичным значением
    /// </summary>
	internal class DefaultEntry : global::App.Csv.LedgerEntry, IRowInfo, ICloneable
    {
        public DefaultEntry(){}

        public override ContentKind Kind
        {
            // Whatever SetBalance stores, this type always reports Height as 1.
            get { return ContentKind.NumberAlt; }
        }

        public override double Height
        {
            get { return 1d; }
        }

        public override string Code
        {
            get { return StringTable.TextValueCode(); }
        }
    }

    /// <summary>
    /// Запись основного средства
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FixedAssetEntry : global::App.Csv.LedgerEntry, global::App.Csv.IAccountSummary, IRowInfo, ICloneable
    {
        private double ratio;
        private string label;
        private DateTime createdAt;
        private int count;
        private int score;
        private double weight;

        public FixedAssetEntry() : this(string.Empty, string.Empty, 0d){}

        public FixedAssetEntry(string value1, string value2) : this(value1, value2, 0d){}

        public FixedAssetEntry(string value1, string value2, double factor) : this(value1, value2, factor, 0d){}

        public FixedAssetEntry(string value1, string value2, double factor, double amount) : base(value1, value2, factor)
        {
            // SetAmount below is hidden by new, so a call through a LedgerEntry reference sets
            // Weight, not this ratio.
            ratio = amount;
            label = string.Empty;
            createdAt = new DateTime(0L);
            // This sets the base value. Calls through FixedAssetEntry go to the SetBalance below,
            // which writes the separate weight field instead.
            base.SetBalance(1d);
        }

        public double GetRatio()
        {
            return ratio;
        }

        public new void SetAmount(double value)
        {
            ratio = value;
        }

        public string GetLabel()
        {
            return label;
        }

        /// <summary>
        /// Hides the base SetName. A call through FixedAssetEntry stores the label, while a call
        /// through LedgerEntry sets Key.
        /// </summary>
        public new void SetName(string value)
        {
            if (value == null)
            {
                throw new NullReferenceException(StringTable.GetString23460(), new ArgumentNullException(StringTable.ArgumentNullText()));
            }
            label = value;
        }

        public int GetCount()
        {
            return count;
        }

        public void SetQuantity(int value)
        {
            count = value;
        }

        public DateTime GetCreatedAt()
        {
            return createdAt;
        }

        public void SetPurchaseDate(DateTime value)
        {
            createdAt = value;
        }

        public override ContentKind Kind
        {
            get { return ContentKind.EmptyAlt; }
        }

        public override string Code
        {
            get { return StringTable.TextValueCode(); }
        }

        public int GetScore()
        {
            return score;
        }

        public void SetPeriod(int value)
        {
            score = value;
        }

        public double GetWeight()
        {
            return weight;
        }

        /// <summary>
        /// Hides the base method. GetWeight returns this value, while Height keeps the base value
        /// of 1.
        /// </summary>
        public new void SetBalance(double value)
        {
            weight = value;
        }

        public override string ToString()
        {
            return string.Format(StringTable.GetString23461(), this.GetCount(), this.GetLabel());
        }
    }

    /// <summary>
    /// Запись с нулевым значением
    /// </summary>
	internal class SimpleEntry : global::App.Csv.LedgerEntry, IRowInfo, ICloneable
    {
        public SimpleEntry(){}

        public override ContentKind Kind
        {
            get { return ContentKind.NumberAlt; }
        }

        public override double Height
        {
            // Whatever SetBalance stores, this type always reports Height as 0.
            get { return 0d; }
        }

        public override string Code
        {
            get { return StringTable.CachedString993(); }
        }
    }
}
