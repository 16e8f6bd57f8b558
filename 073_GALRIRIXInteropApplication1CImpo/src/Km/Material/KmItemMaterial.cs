/*
 * Material item filled by the materials import. It is the common item with type Material plus a
 * settable full unit name; Count and CountUnit come from KmItem.
 */
namespace GALRIRIX.Interop.Application1C.Import.Km.Material
{
    class KmItemMaterial : KmItem, IKmItemMaterial
    {	
        #region Поля
            private string m_fullname;
#endregion Поля

        public KmItemMaterial()
        {
        }

        public override typeKM TypeKM
        {
            get { return typeKM.Material; }
        }

        #region IKmItemMaterial Members

        public string FullUnitName
        {
            get
            {
                return this.m_fullname;
            }
            set
            {
                this.m_fullname = value;
            }
        }

        #endregion
    }
}
