using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Text;
using System.Timers;
using System.Xml.Serialization;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// В этот класс будут записываться настройки последнего
	/// использованного шаблона загрузки.
	/// </summary>
	[Serializable]
	public class ColumnFormatBase
	{
		public ColumnFormatBase()
		{
		}

		public ColumnFormatBase(         
			string    name,
            ArrayList parsers,
            bool      mandatory)
		{
			Name      = name;
			Parsers   = parsers;
			IsMandatory  = mandatory;
		}

		public string Name = "";
		[XmlIgnore]
		public ArrayList Parsers = new ArrayList();
		public bool IsMandatory;

		#region public virtual string BuildLineParserNames()
		public virtual string BuildLineParserNames()
		{
			StringBuilder sb = new StringBuilder();

			foreach (ICellParser parser in Parsers)
			{
				if (sb.Length != 0) sb.Append(",\r\n");
				sb.Append(parser.Name);
			}

			return sb.ToString();
		}
		#endregion
		#region ParsersAsString
		/// <summary>
		/// The parsers are saved as a string of their one-character ids, for example "ABG". On
		/// load, each id is resolved through FindParserById; unknown ids are dropped.
		/// </summary>
		[XmlElement(ElementName="Parsers")]
		public string ParsersAsString
		{
			get
			{
				StringBuilder sb = new StringBuilder();

				foreach (ICellParser cp in Parsers)
				{
					sb.Append(cp.Id);
				}

				return sb.ToString();
			}
			set
			{
                //CustomFieldNames для пользовательских полей,
                //имена которых записаны в CustomFieldNames,
                //а знаки, указывающие на парсер данного
                //пользовательского поля (Parsers), теперь Name==*
                Stack<string> stack_cf = null;
                // Custom-field names are consumed in saved order. If CustomFieldNames is
                // assigned after this setter runs, its setter applies the names instead.
                if (!string.IsNullOrEmpty(m_CustomFieldNames))
                {
                    stack_cf = new Stack<string>();
                    string[] cf_names = m_CustomFieldNames.Split(',');
                    Array.Reverse(cf_names);    // чтобы взять, начиная с первого
                    foreach (string cf_name in cf_names)
                        stack_cf.Push(cf_name);   // в порядке FIFO
                }

				Parsers.Clear();
				for (int i = 0; i < value.Length;  i ++)
				{
					char chr = value[i];

					ICellParser cp = FindParserById(chr);
					if (cp != null)
					{
                        if (typeof(CustomFieldFormatBase).IsAssignableFrom(cp.GetType()) && stack_cf != null)
                        {
                            // More custom-field parsers than saved names makes Pop throw on an
                            // empty stack. The same parser instance may be renamed repeatedly if
                            // FindParserById returns a shared object.
                            cp.Name = stack_cf.Pop();
                            Parsers.Add(cp);
                        }
                        else
						    Parsers.Add(cp);
					}
				}
			}
		}
		#endregion

        #region public string CustomFieldNames
        /// <summary>
        /// Содержит имена пользовательских полей.
        /// Когда имена загружаются, нужно заполнить
        /// cp.Name для тех ICellParser, которые являются
        /// пользовательскими полями (CustomFieldFormatBase).
        /// </summary>
        [XmlIgnore]
        private string m_CustomFieldNames = string.Empty;
        public string CustomFieldNames
        {
            set
            {
                // An empty or whitespace value keeps the previous names; a null value throws.
                string val = value.Trim();
                if (!String.IsNullOrEmpty(val))
                {
                    m_CustomFieldNames = val;
                    string[] cf_names = val.Split(',');
                    int k = 0;
                    foreach (ICellParser cp in Parsers)
                        if (typeof(CustomFieldFormatBase).IsAssignableFrom(cp.GetType()) && k < cf_names.Length)
                            cp.Name = cf_names[k++];
                }
            }
            get
            {
                IList<string> ar_custom_field_names = new List<string>();
                foreach (ICellParser cp in Parsers)
                    if (typeof(CustomFieldFormatBase).IsAssignableFrom(cp.GetType()))
                        ar_custom_field_names.Add(cp.Name);

                string [] cf_names = new string[ar_custom_field_names.Count];
                for (int i = 0; i < ar_custom_field_names.Count; i++)
                    cf_names[i] = ar_custom_field_names[i];

                // Names are joined by commas, so a name that contains a comma splits into two on
                // load.
                return string.Join(",", cf_names);
            }
        }
        #endregion


		#region public virtual ICellParser FindParserById(char id)
		/// <summary>
		/// The base resolves no ids, so ParsersAsString loads no parsers unless a derived class
		/// overrides this.
		/// </summary>
		public virtual ICellParser FindParserById(char id)
		{
			return null;
		}
		#endregion

	}
}
