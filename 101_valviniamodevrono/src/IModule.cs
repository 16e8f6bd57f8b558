using System.Collections.Generic;
using System.Windows.Forms;

namespace valvinia.mod.evrono
{
    /// <summary>
    /// The evrono module as the host wrapper (134 valvinia.mod.evrono.Module) calls it across its
    /// AppDomain: package import/export/sign forms, the exchange-folder run and the web session of
    /// the local abrd page.
    /// </summary>
    public interface IModule : valvinia.mod.IModule
    {
        IMethod Связь_с_LORDATEC { get; set; }
        bool FileCheck(string FilePath);
        byte[] FilePreview(string FilePath);
        Form Import(string FilePath, bool isLoad);
        Form Export(string FilePath, bool isLoad);
        List<string> EVRONODataProcess();
        string ПутьКВебРесурсам();
        string ВебСессияОткрыть();
        string ВебСессияОбновить(string managersJson);
        string ВебЗапрос(string httpMethod, string url, string postData);
        void ВебСессияЗакрыть();
    }
}
