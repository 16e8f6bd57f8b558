/*
 * Adapts the object-level length checker to IChecker, turning the field names it reports as
 * truncated into one readable warning.
 */
using System;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;
using System.Collections;


namespace GALRIRIX.Economic.Objects.Smart
{
	/// <summary>
	/// Средство, проверяющее корректность длин полей объекта
	/// </summary>
	public class LengthFieldsChecker: IChecker
	{
		public GALRIRIX.Economic.Objects.LengthFieldsChecker m_Checker;

		public LengthFieldsChecker(GALRIRIX.Economic.Objects.LengthFieldsChecker checker)
		{
			m_Checker= checker;

		}
	
		#region IChecker Members

		/// <summary>
		/// The warnings list is created only when the checker reports something. One name yields
		/// the singular message, and several names are joined into one plural message: A and B give
		/// "поля \"A\", \"B\" обрезаны…". An item that is not an IObject makes the cast throw.
		/// </summary>
		public void Check(IEconomicItem em, ref System.Collections.ArrayList warnings)
		{
			ArrayList chsw= null;
			m_Checker.Check((IObject)em, ref chsw);

			if(chsw!= null)
			{
				if(warnings== null) warnings= new ArrayList();
				System.Text.StringBuilder sb= new System.Text.StringBuilder();

				if(chsw.Count== 1)
				{
					warnings.Add(String.Format("поле \"{0}\" обрезано, так как превышает максимально допустимую длину", chsw[0]));
				}
				else
				{
					sb.Append("поля ");
					bool firstLoop= true;
					foreach(string s in chsw)
					{
						if(!firstLoop)
						{
							sb.Append(", ");
						}
						firstLoop= false;

						sb.Append("\"");
						sb.Append(s);
						sb.Append("\"");

					}
					sb.Append(" обрезаны, так как превышают максимально допустимую длину");
					warnings.Add(sb.ToString());
				}
			} // if(chsw!= null)
		}
	
		#endregion
	}
}
