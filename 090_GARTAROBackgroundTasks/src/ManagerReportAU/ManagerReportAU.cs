/*
 * Builds an HTML report template from JSON report data by running the report script in a new V8
 * engine. The default script path is the assembly folder plus
 * html\Forms\BackgroundTasks\scripts\managerReportAU.js.
 */
using GARTARO.BackgroundTasks.ManagerReportAU.Controllers;
using System.IO;
using System.Reflection;

namespace GARTARO.BackgroundTasks.ManagerReportAU
{
    public class ManagerReportAU
    {
        public const string HTML_FORMS_FOLDER = @"html\Forms";
        public const string SCRIPT_FODLER = @"BackgroundTasks\scripts";
        public const string SCRIPT_NAME = "managerReportAU.js";

        public static string ApplicationPath => Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        private static string GetScriptPath => Path.Combine(ApplicationPath, HTML_FORMS_FOLDER, SCRIPT_FODLER, SCRIPT_NAME);

        public static string GetHtmlTemplate(string reportDataJson)
        {
            return GetHtmlTemplate(GetScriptPath, reportDataJson);
        }

        public static string GetHtmlTemplate(string scriptPath, string reportDataJson)
        {
            // Each call uses its own engine, which is disposed on return. The two setup scripts
            // must run before the report script so that its define call and library references
            // resolve.
            using (var engine = new Microsoft.ClearScript.V8.V8ScriptEngine())
            {
                engine.Execute(ManagerReportAUController.INIT_GLOBAL);
                engine.Execute(ManagerReportAUController.INIT_MODULES);
                engine.Execute(File.ReadAllText(scriptPath));

                return ManagerReportAUController.GetReportAuTemplateData(engine, reportDataJson);
            }
        }
    }
}
