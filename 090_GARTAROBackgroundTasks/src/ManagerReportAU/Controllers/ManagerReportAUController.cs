/*
 * Runs a browser report script inside a V8 engine. INIT_GLOBAL stubs browser globals and timers,
 * INIT_MODULES supplies a minimal define, and GetReportAuTemplateData then calls the module the
 * script defined, passing it the report data.
 */
using Microsoft.ClearScript;
using Microsoft.ClearScript.V8;

namespace GARTARO.BackgroundTasks.ManagerReportAU.Controllers
{
    internal class ManagerReportAUController
    {
        public const string INIT_GLOBAL = @"
globalThis.$ = {};
globalThis.ko = {};
globalThis.moment = function() {};
globalThis.numberHelper = {};

globalThis.setTimeout = function(callback, ms) { return 0; };
globalThis.clearTimeout = function(id) {};
globalThis.setInterval = function(callback, ms) { return 0; };
globalThis.clearInterval = function(id) {};
";
        /// <summary>
        /// An anonymous define is named managerReportAU; for example define(['ko','txt!a'], f)
        /// calls f(globalThis.ko, modulesStore['txt!a']), and an unknown global resolves to {}.
        /// </summary>
        public const string INIT_MODULES = @"
globalThis.modulesStore = {};
function define(name, deps, factory) {
    if (typeof name !== 'string') {
        factory = deps;
        deps = name;
        name = 'managerReportAU';
    }

    var resolvedDeps = deps.map(function(dep) {
        if (dep.indexOf('txt!') === 0) {
            return globalThis.modulesStore[dep]; 
        }
        return globalThis[dep] || {};
    });

    var result = typeof factory === 'function' ? factory.apply(null, resolvedDeps) : factory;
    globalThis.modulesStore[name] = result;
    if(name === 'managerReportAU') {
        globalThis.managerReportAU = result;
    }
}
define.amd = {};
";
        public const string GENERATE_TEMPLATE_FUNCTION = "globalThis.managerReportAU.GetReportAuTemplateData(globalThis.generationReportData);";

        public static string GetReportAuTemplateData(V8ScriptEngine engine, string reportDataJson)
        {
            // The JSON is parsed inside the engine and stored as a script global, which the
            // evaluated expression reads; a null result is returned as null.
            engine.Script.generationReportData = engine.Script.JSON.parse(reportDataJson);
            var data = engine.Evaluate(GENERATE_TEMPLATE_FUNCTION);

            return data?.ToString();
        }
    }
}
