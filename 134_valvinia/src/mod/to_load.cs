/*
 * Reads a JSON list of module entries, each with a name and assembly name, and builds the standard
 * backslash-separated path to a module's amod DLL.
 */
using System.Collections.Generic;
using System.IO;
using System.Web.Script.Serialization;

namespace valvinia.mod {
    public class to_load {
        public string name;
        public string assembly_name;

        private static JavaScriptSerializer serializer = new JavaScriptSerializer();

        public static List<to_load> load(string path_to_settings_file) {
            var json_text = File.ReadAllText(path_to_settings_file);
            // The JSON must be an array of objects whose keys match these field names.
            return serializer.Deserialize<List<to_load>>(json_text);
        }

        /// <summary>
        /// Path: (modules dir) + (module name) + \ext\ + (amod.* dll file)
        /// </summary>
        public static string build_std_path(string path_to_modules, string name) {

            path_to_modules = fix_last_slash(path_to_modules);

            // Example: "C:\mods" and "x" give "C:\mods\x\ext\amod.x.dll".
            return path_to_modules + name + "\\ext\\amod." + name + ".dll";
        }

        public static string fix_last_slash(string path_to_modules) {
            // An empty string throws here. Only a backslash counts, so a trailing "/" still gets
            // "\" appended.
            var c = path_to_modules[path_to_modules.Length - 1];

            if ('\\' != c) {
                path_to_modules += "\\";
            }

            return path_to_modules;
        }


    }
}
