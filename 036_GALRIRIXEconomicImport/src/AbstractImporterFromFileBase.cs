/*
 * Adds a source file name to the importer base and replaces the start progress text with one that
 * also names that file. WriteAbsolutePathForFile decides whether the whole name or only its last
 * part is shown. Reading the file is left to Do in derived classes.
 */
using System.IO;

using System.Windows.Forms;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for AbstractImporterFromFileBase.
	/// </summary>
	public abstract class AbstractImporterFromFileBase : AbstractImporterBase
	{
        protected string m_FileName;

        /// <summary>
        /// When false, the message shows only Path.GetFileName of m_FileName, e.g. "C:\in\bank.txt"
        /// becomes "bank.txt"; when true, the name appears exactly as passed in.
        /// </summary>
        public bool WriteAbsolutePathForFile = true;

        public AbstractImporterFromFileBase(
			IImporterResolve importer_resolve, 
			string fname
			) : base(importer_resolve)
		{
            m_FileName = fname;
		}

        public AbstractImporterFromFileBase(
            IImporterResolve importer_resolve,
            string fname,
            bool WriteAbsolutePathForFile
            ) : base(importer_resolve)
        {
            m_FileName = fname;
            this.WriteAbsolutePathForFile = WriteAbsolutePathForFile;
        }

        #region string StartMessage(long length)
        protected override OBVEVO.Common.CS.Common.IMessageBuilder CreateStartMessage(long length)
		{
			// The builder copies the name and flag now, so changing WriteAbsolutePathForFile later
			// does not alter a message already created.
			return new __MessageBuilder(length, m_FileName, WriteAbsolutePathForFile);
		}
		private class __MessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
		{
			private long m_TempDBSize;
            private string m_FileName;
            private bool m_WriteAbsolutePathForFile;

            public __MessageBuilder(long length, string fname, bool WriteAbsolutePathForFile)
			{
				m_TempDBSize = length;
                m_FileName = fname;
                m_WriteAbsolutePathForFile = WriteAbsolutePathForFile;
			}

			public string MessageText
			{
				get
				{
                    string str = m_WriteAbsolutePathForFile ? m_FileName : System.IO.Path.GetFileName(m_FileName);
					return string.Format(
						"Начинается чтение ({0} байт) из файла\r\n \"{1}\"", 
						m_TempDBSize, str);
				}
			}
		}
        #endregion

        public abstract override void Do();
    }
}
