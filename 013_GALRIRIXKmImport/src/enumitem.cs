/*
 * Holds one enumeration value exposed as read-only text, and event data that carries a single such
 * value to a handler.
 */
using System;

namespace GALRIRIX.KmImport
{
	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	public class AppendEnumItemArgs: System.EventArgs
	{
		private IEnumItem m_EnumItem;

		public AppendEnumItemArgs(IEnumItem AppendEnumItem)
		{
			m_EnumItem = AppendEnumItem;
		}

		public IEnumItem AppendEnumItem
		{
			get
			{
                return m_EnumItem;
			}
		}
	}

	public interface IEnumItem
	{
		string Identifier { get; }
		string Present { get; }
		string Description { get; }
	}
}
