/*
 * Work-in-progress item counted as a single piece. Type, count and unit are fixed, and the balance
 * comes from the importer.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	[Serializable]
	public class KmItemWorkInProc: KmItem
	{
		public KmItemWorkInProc()
		{
		}

        #region IKmItem Members
        public override typeKM TypeKM
        {
            get
            {
                return typeKM.WorkInProcess;
            }
        }

        /// <summary>
        /// Always 1; values assigned through the inherited setter are not seen through this getter.
        /// </summary>
        public override double Count
        {
            get
            {
                return 1;
            }
        }

        public override string CountUnit
        {
            get
            {
                return "шт.";
            }
        }
        #endregion
    }
}
