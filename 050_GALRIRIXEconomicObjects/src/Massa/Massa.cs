/*
 * Abstract base of the property-mass records, adding a Number and a Name to ObjectItem. Its Type
 * getter returns typeof(Massa), and each concrete subclass overrides it with its own type. The
 * importer compares that value for exact equality to choose how a record is copied.
 */
using System;
using System.Windows;
using System.Windows.Forms;
using System.Diagnostics;
using GALRIRIX.Economic.Objects.Mock;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    #region Базовый класс
    /// <summary>
    /// Базовый класс для моделей массы
    /// </summary>
    [DebuggerDisplay("{Name}")]
    public abstract class Massa : ObjectItem, IMassa
	{
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int m_Number;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_Name;
        #region PBUG
        public override Type Type
		{
			get{return typeof(Massa);}
		}

		public int Number
        {
            get { return m_Number; }
			set{m_Number = value; }
		}

		public string Name
        {
            get { return m_Name; }
			set{m_Name = value;}
		}

		#endregion

		#region Constructors
		protected Massa()
		{}
		#endregion
	}
    #endregion
}
