/*
 * Plain holder for one enumeration value, filled by EnumImport1C. ToString prefers the
 * presentation text. For example, Present "Основное" prints as "Основное", while a null or empty
 * Present falls back to Identifier.
 */
namespace GALRIRIX.KmImport.Import1C
{
    class EnumItem: GALRIRIX.KmImport.IEnumItem
    {
        #region IEnumItem Members
        private string m_Identifier;

        public EnumItem()
        {
        }

        public string Identifier
        {
            get
            {
                return m_Identifier;
            }
            set
            {
                m_Identifier = value;
            }
        }
        private string m_Present;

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
        }
        private string m_Description;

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
        }
        #endregion

        public override string ToString()
        {
            if (Present != null && Present.Length > 0)
                return Present;

            return m_Identifier;
        }
    }
}
