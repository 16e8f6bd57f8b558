/*
 * Adapts the general LengthFieldsChecker to IChecker. It runs the check on the item and turns the
 * list of truncated field names into one warning string, singular for one name and plural with a
 * quoted, comma-separated list for several.
 */
using System;
using System.Text;
using GALRIRIX.Economic.Import;
using System.Collections;

namespace GALRIRIX.Economic.Objects.Smart
{
	public class LengthFieldsChecker : IChecker
	{
		public GALRIRIX.Economic.Objects.LengthFieldsChecker m_Checker;
		public LengthFieldsChecker(GALRIRIX.Economic.Objects.LengthFieldsChecker checker)
		{
			m_Checker = checker;
		}
		#region IChecker Members

		/// <summary>
		/// warnings is created only when the inner check reports something. One name gives the
		/// singular message. Names "Note" and "Category" give a single plural message listing
		/// "Note", "Category". An empty reported list still reaches the plural branch with no
		/// names.
		/// </summary>
		public void Check(IEconomicItem em, ref ArrayList warnings)
		{
			ArrayList w_ex = null;
			// A direct cast, so an item that is not IObject throws InvalidCastException.
			m_Checker.Check((IObject)em, ref w_ex);
			if (w_ex != null)
			{
				if (warnings == null)
				{
					warnings = new ArrayList();
				}
				StringBuilder sb = new StringBuilder();
				if (w_ex.Count == 1)
				{
					warnings.Add(String.Format("поле \"{0}\" обрезано, так как превышает максимально допустимую длину", w_ex[0]));
					return;
				}
				else
				{
					sb.Append("поля ");
					bool first = true;
					foreach (string name in w_ex)
					{
						if (!first)
						{
							sb.Append(", ");
						}
						first = false;
						sb.Append("\"");
						sb.Append(name);
						sb.Append("\"");
					}
					sb.Append(" обрезаны, так как превышают максимально допустимую длину");
					warnings.Add(sb.ToString());
				}
			}
		}
		#endregion
	}
}
