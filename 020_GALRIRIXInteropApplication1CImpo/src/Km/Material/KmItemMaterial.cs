/*
 * Material item that adds a full unit name to the base fields, with its type fixed as Material.
 */
namespace GALRIRIX.Interop.Application1C.Import.Km.Material
{
	/// <summary>
	/// Summary description for KmItemMaterial.
	/// </summary>
	internal class KmItemMaterial: KmItem, IKmItemMaterial
	{
		private string m_fullname;

		public KmItemMaterial():base()
		{
		}

		#region IKmItemMaterial Members

		public override typeKM TypeKM
		{
			get
			{
				return typeKM.Material;
			}
		}

		/// <summary>
		/// Filled from the full-name attribute of the unit reference during the material import.
		/// </summary>
		public string FullUnitName
		{
			get
			{
				return m_fullname;
			}
			set
			{
				m_fullname = value;
			}
		}

		#endregion
	}
}
