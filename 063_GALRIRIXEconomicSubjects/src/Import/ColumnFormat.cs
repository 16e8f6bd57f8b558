/*
 * Column definition for subject import whose parser list can be shown as text and whose parsers
 * are resolved by id through the shared predefined set.
 */
using System.Collections;
using System.Collections;
using System;
using System.Text;
using System.Xml.Serialization;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
	/// <summary>
	/// Summary description for ColumnFormat.
	/// </summary>
  [Serializable]
	public class ColumnFormat : ColumnFormatBase
	{
   public ColumnFormat()
   {
   }

   public ColumnFormat(string name, ArrayList parsers, bool mandatory)
    : base(name, parsers, mandatory)
   {
   }

 		/// <summary>
 		/// Entries are joined with a comma and a line break. An "Address" parser contributes its
 		/// typeAddress and any other parser its Name. For example, a parser named "X" followed by
 		/// an address parser with typeAddress "Y" gives "X,\r\nY". No parsers gives an empty
 		/// string.
 		/// </summary>
 		public override string BuildLineParserNames()
		{
			StringBuilder result = new StringBuilder();
			foreach (ICellParser parser in Parsers)
			{
				if (result.Length != 0)
					result.Append(",\r\n");

				if (parser.Type == "Address")
				{
					result.Append((parser as ITypeAddress).typeAddress);
				}
				else
				{
					result.Append(parser.Name);
				}
			}
			return result.ToString();
		}

   public override GALRIRIX.Economic.Import.ICellParser FindParserById(char id)
   {
    // Looks only in Predefined.Instance, not in this column's own Parsers.
    return Predefined.Instance.FindParserById(id);
   }
  }
}
