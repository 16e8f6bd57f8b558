/*
 * Item for a VAT balance; its type, count and unit are fixed, and only the inherited name, number,
 * balance and comment vary.
 */
using System;

namespace GALRIRIX.KmImport
{
    [Serializable()]
    public class KmItemNDS : KmItem
    {
        public KmItemNDS()
        {
        }

        #region IKmItem Members

        /// <summary>
        /// Reports the NDS type.
        /// </summary>
        public override typeKM TypeKM
        {
	        get
	        {
		        return typeKM.NDS;
	        }
        }

        /// <summary>
        /// Always 0. The inherited setter still stores a value, but this getter never returns it.
        /// </summary>
        public override double Count
        {
	        get
	        {
		        return 0;
	        }
        }

        public override string CountUnit
        {
	        get
	        {
		        return "рубль";
	        }
        }
        #endregion
    }
}
