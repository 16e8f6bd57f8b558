/*
 * Imports subjects from an XML file by opening the file, wrapping it in an XmlTextReader and
 * passing the reader and its underlying stream to the inherited Do overload, which does the import
 * and updates the total and success counters. The stream length is stored in process_length first,
 * and those progress calls use it. An XmlException is reported through the progress error and
 * finish callbacks with the counts reached so far, while any other exception propagates after the
 * finally block closes the reader and file.
 */
using System;
using System.Text;

using System.Xml;

using System.IO;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS.Common;


namespace GALRIRIX.Economic.Subjects
{
    public class ImporterFromXMLFile : ImportFromXMLBase
    {
        public ImporterFromXMLFile(IESHome home, string fname)
            :base(home, fname)
        {
        }

        public ImporterFromXMLFile(IESHome home, string fname, bool WriteAbsolutePathForFile)
            : base(home, fname, WriteAbsolutePathForFile)
        {
        }

        public override void Do()
        {
            StreamReader fs = null;
            XmlTextReader reader = null;
            Stream stream = null;

            int count = 0;
            int success = 0;
            try
            {
                // The file is decoded with Encoding.Default unless the XML reader detects another
                // encoding.
                fs = new StreamReader(this.m_FileName, System.Text.Encoding.Default);
                reader = new XmlTextReader(fs);
                // With no resolver, external resources such as DTDs referenced by the file are not
                // fetched.
                reader.XmlResolver = null;
                stream = fs.BaseStream;
                this.process_length = stream.Length;

                Do(reader, stream, ref count, ref success);

            }
            catch (System.Xml.XmlException e)
            {
                // The message text is built around the exception's own message so the parse
                // failure detail is shown to the user.
                String mess = String.Format("Ошибка в структуре xml-файла (возможно он испорчен) - {0}", e.Message);
                this.ProcessProgress_Error(process_length, process_length, new StringMessageBuilder(mess));
                this.ProcessProgress_Finish(process_length, process_length, CreateFinishMessage(count, success));

            }
            finally
            {
                if (reader != null)
                {
                    // The reader is closed before the StreamReader it wraps; both checks allow for
                    // failure before either was created.
                    reader.Close();
                }
                if (fs != null)
                {
                    fs.Close();
                }
            }
        }
    }
}
