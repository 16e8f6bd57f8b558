using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using AmaCore;
using App.Resources;
using DebtorProcedures;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic.FileIO;

namespace App.Data4
{
    /// <summary>
    /// Holds the revision number, profile settings and licence collection, persisted as one
    /// encrypted XML document in the roaming application-data folder. The static members manage the
    /// per-machine files and the other encrypted files beside it.
    /// </summary>
    internal class InfoStore
    {
        private int revision;
        private SettingsBagList profile;
        private LicenseCollection summary;
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(InfoStore));
        /// <summary>
        /// Empty until SaveMachineInfo first runs in this process; after that every save, and
        /// GetDataFilePath and DeleteInfoFile, use the same generated name.
        /// </summary>
        private static string dataFileName = string.Empty;

        public static string GetAssemblyInfoPath()
        {
            return Path.Combine(Path.GetDirectoryName(typeof(InfoStore).Assembly.Location), StringTable.aVg());
        }

        public static string GetAppDataInfoPath()
        {
            return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), StringTable.BP()), StringTable.aVg());
        }

        /// <summary>
        /// Creates the folder if absent, so callers can write into the returned path at once.
        /// </summary>
        public static string EnsureDataFolder()
        {
            string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), StringTable.aVH());
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
            return path;
        }

        public static string GetBinaryInfoPath()
        {
            return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), StringTable.BP()), StringTable.aVh());
        }

        public static string GetContractPath()
        {
            return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), StringTable.BP()), StringTable.aVI());
        }

        /// <summary>
        /// Creates the folder beside the database but not the file. While dataFileName is still
        /// empty, the result is only the folder path.
        /// </summary>
        public static string GetDataFilePath()
        {
            string text = Path.GetDirectoryName(AppConfig.k().DatabasePath) + StringTable.aVi();
            string result = Path.Combine(text, InfoStore.dataFileName);
            if (!Directory.Exists(text))
            {
                Directory.CreateDirectory(text);
            }
            return result;
        }

        public static void SaveMachineInfo()
        {
            try
            {
                // A new GUID-based name is made once per process, so each machine or session
                // writes its own file and never overwrites another's.
                if (Operators.CompareString(InfoStore.dataFileName, string.Empty, false) == 0)
                {
                    InfoStore.dataFileName = string.Format(StringTable.aVJ(), Guid.NewGuid(), StringTable.nC());
                }
                // File.CreateText truncates any earlier content. If serialising or encrypting
                // throws, the writer is not closed, and the failure is only logged.
                StreamWriter streamWriter = File.CreateText(InfoStore.GetDataFilePath());
                string s = JsonHelper.Serialize(new ProcedureOption
                {
                    Code = Environment.MachineName,
                    Name = Environment.UserName
                });
                // Every encrypted file here follows the same steps: set up with Phase4, load the
                // shared key, then encrypt with the second shared value and Base64 the result.
                // Readers must repeat these exact steps, or decryption fails.
                J encryptor = new J(PhaseCode.Phase4);
                encryptor.A(Encoding.UTF8.GetBytes(StringTable.aVj()));
                streamWriter.Write(Convert.ToBase64String(encryptor.A(Encoding.UTF8.GetBytes(s), Encoding.UTF8.GetBytes(StringTable.aVK()))));
                streamWriter.Flush();
                streamWriter.Close();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                InfoStore.log.ErrorFormat(StringTable.aVk(), new object[]
                {
                    ex2.Message
                });
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Treats every file in the data folder as a machine record. One unreadable or foreign file
        /// stops the loop and is only logged, so the list holds just the records read before it.
        /// </summary>
        public static List<ProcedureOption> LoadAllMachineInfo()
        {
            DirectoryInfo directory = new DirectoryInfo(Path.GetDirectoryName(InfoStore.GetDataFilePath()));
            FileInfo[] files = directory.GetFiles();
            List<ProcedureOption> list = new List<ProcedureOption>();
            try
            {
                // If the folder is empty, an empty list is returned. The folder is created by
                // GetDataFilePath, so GetFiles does not fail on a missing folder.
                if (files.Count<FileInfo>() > 0)
                {
                    foreach (FileInfo fileInfo in files)
                    {
                        ProcedureOption option = new ProcedureOption();
                        StreamReader streamReader = fileInfo.OpenText();
                        string s = streamReader.ReadToEnd();
                        streamReader.Close();
                        j decryptor = new j(PhaseCode.Phase4);
                        decryptor.A(Encoding.UTF8.GetBytes(StringTable.aVj()));
                        option = JsonHelper.Deserialize<ProcedureOption>(Encoding.UTF8.GetString(decryptor.A(Convert.FromBase64String(s), Encoding.UTF8.GetBytes(StringTable.aVK()))));
                        list.Add(option);
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                InfoStore.log.ErrorFormat(StringTable.aVL(), new object[]
                {
                    ex2.Message
                });
                ProjectData.ClearProjectError();
            }
            return list;
        }

        /// <summary>
        /// Deletes only this process's own record, because the path depends on dataFileName. If no
        /// name was made yet, the path is the folder, File.Exists is false, and nothing is removed.
        /// </summary>
        public static void DeleteInfoFile()
        {
            try
            {
                if (File.Exists(InfoStore.GetDataFilePath()))
                {
                    File.Delete(InfoStore.GetDataFilePath());
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                InfoStore.log.ErrorFormat(StringTable.aVl(), new object[]
                {
                    ex2.Message
                });
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Unlike the binary-info and profile paths, the contract file's writer is disposed even if
        /// encryption throws. Errors reach the caller.
        /// </summary>
        public static void SaveContract(string xml)
        {
            using (StreamWriter streamWriter = File.CreateText(InfoStore.GetContractPath()))
            {
                J encryptor = new J(PhaseCode.Phase4);
                encryptor.A(Encoding.UTF8.GetBytes(StringTable.aVj()));
                streamWriter.Write(Convert.ToBase64String(encryptor.A(Encoding.UTF8.GetBytes(xml), Encoding.UTF8.GetBytes(StringTable.aVK()))));
            }
        }

        /// <summary>
        /// Throws if the file is missing or cannot be decrypted. LoadBinaryInfo instead returns an
        /// empty string.
        /// </summary>
        public static string LoadContract()
        {
            string result = string.Empty;
            using (StreamReader streamReader = File.OpenText(InfoStore.GetContractPath()))
            {
                string s = streamReader.ReadToEnd();
                j decryptor = new j(PhaseCode.Phase4);
                decryptor.A(Encoding.UTF8.GetBytes(StringTable.aVj()));
                result = Encoding.UTF8.GetString(decryptor.A(Convert.FromBase64String(s), Encoding.UTF8.GetBytes(StringTable.aVK())));
            }
            return result;
        }

        public static void SaveBinaryInfo(string text)
        {
            StreamWriter streamWriter = File.CreateText(InfoStore.GetBinaryInfoPath());
            J encryptor = new J(PhaseCode.Phase4);
            encryptor.A(Encoding.UTF8.GetBytes(StringTable.aVj()));
            streamWriter.Write(Convert.ToBase64String(encryptor.A(Encoding.UTF8.GetBytes(text), Encoding.UTF8.GetBytes(StringTable.aVK()))));
            streamWriter.Flush();
            streamWriter.Close();
        }

        /// <summary>
        /// Any failure, including a missing file, gives an empty string, so callers cannot tell
        /// "absent" from "unreadable".
        /// </summary>
        public static string LoadBinaryInfo()
        {
            string result = string.Empty;
            try
            {
                StreamReader streamReader = File.OpenText(InfoStore.GetBinaryInfoPath());
                string s = streamReader.ReadToEnd();
                streamReader.Close();
                j decryptor = new j(PhaseCode.Phase4);
                decryptor.A(Encoding.UTF8.GetBytes(StringTable.aVj()));
                result = Encoding.UTF8.GetString(decryptor.A(Convert.FromBase64String(s), Encoding.UTF8.GetBytes(StringTable.aVK())));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
            return result;
        }

        /// <summary>
        /// Removes the profile, binary-info and contract files. The per-machine records in the data
        /// folder are kept. The first failed delete skips the remaining ones without logging.
        /// </summary>
        public static void DeleteAllInfoFiles()
        {
            try
            {
                if (FileSystem.FileExists(InfoStore.GetAppDataInfoPath()))
                {
                    FileSystem.DeleteFile(InfoStore.GetAppDataInfoPath());
                }
                if (FileSystem.FileExists(InfoStore.GetBinaryInfoPath()))
                {
                    FileSystem.DeleteFile(InfoStore.GetBinaryInfoPath());
                }
                if (FileSystem.FileExists(InfoStore.GetContractPath()))
                {
                    FileSystem.DeleteFile(InfoStore.GetContractPath());
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
        }

        public int GetRevision()
        {
            return this.revision;
        }

        public SettingsBagList GetProfile()
        {
            return this.profile;
        }

        public LicenseCollection GetSummary()
        {
            return this.summary;
        }

        /// <summary>
        /// Loading in the constructor means a new instance already reflects the saved file, or
        /// defaults when it is missing or corrupt.
        /// </summary>
        public InfoStore()
        {
            this.revision = 0;
            this.profile = new SettingsBagList();
            this.summary = new LicenseCollection();
            this.Load();
        }

        public void Load()
        {
            // Starting from defaults means a missing file leaves a clean empty state, not values
            // from an earlier load.
            this.Reset();
            try
            {
                if (File.Exists(InfoStore.GetAppDataInfoPath()))
                {
                    StreamReader streamReader = File.OpenText(InfoStore.GetAppDataInfoPath());
                    string s = streamReader.ReadToEnd();
                    streamReader.Close();
                    j decryptor = new j(PhaseCode.Phase4);
                    decryptor.A(Encoding.UTF8.GetBytes(StringTable.aVj()));
                    this.ReadXml(Encoding.UTF8.GetString(decryptor.A(Convert.FromBase64String(s), Encoding.UTF8.GetBytes(StringTable.aVK()))));
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                // Configuration errors go up to the caller. Any other failure, such as bad Base64,
                // a wrong key or malformed XML, quietly falls back to defaults.
                if (ex2 is System.Configuration.ConfigurationErrorsException)
                {
                    throw ex2;
                }
                this.Reset();
                ProjectData.ClearProjectError();
            }
        }

        public void Save()
        {
            // Writes whatever ToString returns. If serialisation failed, that is an empty string,
            // and the existing file is left untouched.
            string xml = this.ToString();
            if (string.IsNullOrEmpty(xml))
            {
                return;
            }
            StreamWriter streamWriter = File.CreateText(InfoStore.GetAppDataInfoPath());
            J encryptor = new J(PhaseCode.Phase4);
            encryptor.A(Encoding.UTF8.GetBytes(StringTable.aVj()));
            streamWriter.Write(Convert.ToBase64String(encryptor.A(Encoding.UTF8.GetBytes(xml), Encoding.UTF8.GetBytes(StringTable.aVK()))));
            streamWriter.Flush();
            streamWriter.Close();
        }

        public void Reset()
        {
            this.revision = 0;
            this.profile = new SettingsBagList();
            this.summary = new LicenseCollection();
        }

        /// <summary>
        /// Element order here (revision, profile wrapper, licence summary) must match the
        /// sequential reads in ReadXml exactly.
        /// </summary>
        public override string ToString()
        {
            string text;
            try
            {
                StringWriter stringWriter = new StringWriter();
                XmlTextWriter xmlTextWriter = new XmlTextWriter(stringWriter);
                xmlTextWriter.WriteStartElement(StringTable.aUN());
                xmlTextWriter.WriteElementString(StringTable.aUJ(), Conversions.ToString(this.revision));
                xmlTextWriter.WriteStartElement(StringTable.aUk());
                // The profile's XML is written raw inside its wrapper, so ReadXml can read it back
                // as nested markup. The summary is written as escaped text instead.
                xmlTextWriter.WriteRaw(this.profile.ToString());
                xmlTextWriter.WriteEndElement();
                xmlTextWriter.WriteElementString(StringTable.aVM(), this.summary.ToString());
                xmlTextWriter.WriteEndElement();
                xmlTextWriter.Close();
                text = stringWriter.ToString();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                RecordHelper.ShowError(ex2);
                text = string.Empty;
                ProjectData.ClearProjectError();
            }
            return text;
        }

        private void ReadXml(string xml)
        {
            try
            {
                new SettingsBagList();
                // DTD processing is prohibited so the decrypted content cannot pull in external
                // entities.
                XmlTextReader xmlReader = new XmlTextReader(xml, XmlNodeType.Element, null);
                xmlReader.DtdProcessing = DtdProcessing.Prohibit;
                xmlReader.ReadStartElement(StringTable.aUN());
                // A non-numeric revision throws here, and the catch resets all three fields, not
                // just the revision.
                this.revision = Conversions.ToInteger(xmlReader.ReadElementString(StringTable.aUJ()));
                xmlReader.ReadStartElement(StringTable.aUk());
                this.profile = SettingsBagList.FromXml(xmlReader.ReadOuterXml());
                xmlReader.ReadEndElement();
                this.summary = LicenseCollection.Deserialize(xmlReader.ReadElementString(StringTable.aVM()));
                xmlReader.ReadEndElement();
                xmlReader.Close();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                if (ex2 is System.Configuration.ConfigurationErrorsException)
                {
                    throw ex2;
                }
                this.Reset();
                ProjectData.ClearProjectError();
            }
        }
    }
}
