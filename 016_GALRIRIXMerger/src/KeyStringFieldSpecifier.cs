/*
 * A simple string field whose specifier reports itself as a key field.
 */
namespace GALRIRIX.Merger
{
	public class KeyStringFieldSpecifier : SimpleStringFieldSpecifier
	{
		public KeyStringFieldSpecifier( string rgn, string rn, string n) : base( rgn, rn, n)
		{
			m_IsKeyField = true;
		}
	}
}
