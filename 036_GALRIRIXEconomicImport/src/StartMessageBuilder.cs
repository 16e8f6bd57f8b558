/*
 * Builds the start text for writing items: the count followed by a noun form chosen by WordEnding.
 */
using System.Runtime.Remoting;
using System.Runtime.Remoting.Contexts;
using System.Runtime.Remoting.Lifetime;
using System.Security.Permissions;


namespace GALRIRIX.Economic.Import
{
	// класс, который генерирует сообщения в процессе обработки
	public class StartMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
	{
		private long m_TempDBSize = 0;

		public StartMessageBuilder(long length)
		{
			m_TempDBSize = length;
		}

		public string MessageText
		{
			get
			{
				// length is cast to int only to choose the word ending; the number itself is
				// printed in full.
				return string.Format(
					"Начинается запись ({0} {1}).",
					m_TempDBSize,
					OBVEVO.Common.CS.WordEnding.Objects.GetWordEnding((int)m_TempDBSize));
			}
		}
	}
}
