/*
 * Internal settable implementation of IEnumItem, filled by EnumImport1C.ImportEnum from 1C
 * enumeration metadata; ToString prefers the presentation text.
 */
namespace GALRIRIX.KmImport
{
    internal class EnumItem : IEnumItem
    {
        private string m_Identifier;
        private string m_Present;
        private string m_Description;

        /// <summary>
        /// Fields start null until ImportEnum assigns them.
        /// </summary>
        public EnumItem() {}

        #region IEnumItem Members

        public string Identifier
        {
            get {
                return m_Identifier;
            }
            set
            {
                m_Identifier = value;
            }
        } // Identifier

        public string Present
        {
            get
            {
                return m_Present;
            }
            set
            {
                m_Present = value;
            }
        } // Present

        public string Description
        {
            get
            {
                return m_Description;
            }
            set
            {
                m_Description = value;
            }
        } // Description

        #endregion

        /// <summary>
        /// Returns the presentation when it is non-null and non-empty, otherwise the identifier,
        /// which may itself be null.
        /// </summary>
        public override string ToString()
        {
            if (Present != null && Present.Length != 0) 
                return Present;
            else
                return m_Identifier;
        }
    } // class EnumItem

}
