/*
 * Adapts the subject length checker to the import checker interface. It runs the subject checker,
 * then turns the names of truncated fields into one warning string added to the caller's list. One
 * name gives the singular message; several give a plural message with the names quoted and
 * separated by commas.
 */
using System.Collections;
using System.Collections;
using System;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Subjects.Mock;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Smart
{
	/// <summary>
	/// Summary description for LengthFieldsChecker.
	/// </summary>
	public class LengthFieldsChecker : GALRIRIX.Economic.Import.IChecker
	{
		///<summary>
		/// Use this value to initialize the property of the same name 'Checker'
		///</summary>
		public GALRIRIX.Economic.Subjects.LengthFieldsChecker m_Checker;


		public LengthFieldsChecker(GALRIRIX.Economic.Subjects.LengthFieldsChecker checker)
		{
			// Stored as given. Check calls it on every run, so it must be set.
			m_Checker = checker;
		}

		#region IChecker Members

		public void Check(GALRIRIX.Economic.Import.IEconomicItem em, ref System.Collections.ArrayList warnings)
		{
			// Starts as null. The subject checker is expected to create the list only when it has
			// something to report, and nothing is added while it stays null.
			ArrayList tmp = null;
			// The item must be an ISubject, or the cast throws.
			m_Checker.Check((ISubject)em, ref tmp);
			if (tmp != null)
			{
				// The caller's list is created only when a warning is about to be added.
				if (warnings == null)
					warnings = new System.Collections.ArrayList();
				System.Text.StringBuilder sb = new System.Text.StringBuilder();
				if (tmp.Count == 1)
				{
					warnings.Add(String.Format("поле \"{0}\" обрезано, так как превышает максимально допустимую длину", tmp[0]));
				}
				else
				{
					sb.Append("поля ");
					bool _isFirst = true;

					// For names A and B this builds: поля "A", "B" followed by the plural ending.
					foreach (string _sTemp in tmp)
					{
						if (!_isFirst)
						{
							sb.Append(", ");
						}
						_isFirst = false;
						sb.Append("\"");
						sb.Append(_sTemp);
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
