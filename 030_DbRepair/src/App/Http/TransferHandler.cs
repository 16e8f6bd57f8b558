/*
 * Declares two interfaces and an enum: a sender taking section, change, before and after values
 * plus SQL text, a numbered case enum, and a writer that emits schema objects as text.
 */
using System.IO;

namespace App.Http
{
	public interface	IConnectionSettings
	{
		void	SendFormRequest (string group, string strSection, string strChange, string strBefore, string strAfter, string strSql);
	}


	public enum	CharCase
	{
		/// <summary>
		/// Starting at -1 makes Zero equal 0, so each later member's value matches its name, up to
		/// Twelve = 12.
		/// </summary>
		Minus = -1,
		Zero,
		One,
		Two,
		Three,
		Four,
		Five,
		Six,
		Seven,
		Eight,
		Nine,
		Ten,
		Eleven,
		Twelve,
	}


	public interface	IScriptWriter
	{
		/// <summary>
		/// Each method writes one schema object to the given TextWriter.
		/// </summary>
		void	WriteTable (TextWriter w, DbRepair.SchemaCompare.Models.DbTableInfo thisTbl);
		void	WriteIndex (TextWriter w, DbRepair.SchemaCompare.Models.DbIndex index);
		void	WriteForeignKey (TextWriter w, DbRepair.SchemaCompare.Models.DbForeignKey fkey);
		void	WriteView (TextWriter w, DbRepair.SchemaCompare.Models.DbView view);
	}

}
