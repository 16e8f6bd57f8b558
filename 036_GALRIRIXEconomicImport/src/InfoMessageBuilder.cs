/*
 * Formats per-item progress texts for the import loop: a plain line, a headline followed by
 * indented warnings, and an already-exists notice. Each keeps the zero-based index i and prints i
 * + 1, so i = 0 shows as item 1.
 */
using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Contexts;
using System.Runtime.Remoting.Lifetime;
using System.Security.Permissions;
using System.Text;

namespace GALRIRIX.Economic.Import
{
	public class InfoMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
	{
		protected string _name_item;
		protected int i;

		public InfoMessageBuilder(
			string name_item,
			int i
			)
		{
			this._name_item = name_item;
			this.i = i;
		}

		public virtual string MessageText
		{
			get
			{
				return string.Format(
					"{0}-й элемент : <{1}>", 
					i + 1, _name_item);
			}
		}
	}

	public class TransactionWarningsMessageBuilder : InfoMessageBuilder
	{

		private System.Collections.IEnumerable m_Warnings;

		public TransactionWarningsMessageBuilder(
			string name_item,
			int i,
			System.Collections.IEnumerable warnings)
			: base (name_item, i)
		{
			this.m_Warnings = warnings;
		}

		public override string MessageText
		{
			get
			{
				System.Text.StringBuilder sbLegenda = new System.Text.StringBuilder();
				sbLegenda.AppendFormat("При добавлении {0}-го объекта <{1}>",
					i + 1, 
					_name_item);

				// Every warning is read as a string, so a non-string entry throws
				// InvalidCastException; each goes on its own line after a two-space indent.
				foreach (string line in m_Warnings)
				{
					sbLegenda.Append("\r\n");
					sbLegenda.Append("  ");	// поместить отступ
					sbLegenda.Append(line);
				}

				return sbLegenda.ToString();
			}
		}
	}

	/// <summary>
	/// Уже есть в базе.
	/// </summary>
	public class AlreadyExistsMessageBuilder : InfoMessageBuilder
	{
		public AlreadyExistsMessageBuilder(
			string name_item,
			int i
			) : base (name_item, i)
		{ }

		/// <summary>
		/// Puts the index before the name, unlike the base text.
		/// </summary>
		public override string MessageText
		{
			get
			{
				return string.Format(
					"{0}-й объект уже есть в базе (<{1}>)", i + 1, _name_item);
			}
		}
	}
}
