/*
 * Reads a JSON list of module entries from a settings file and builds the standard DLL path for a
 * module name inside a modules directory.
 */
using valvinia.mod;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Remoting;
using System.Web.Script.Serialization;


namespace valvinia.mod
{
    public class to_load
    {
        static JavaScriptSerializer serializer = new JavaScriptSerializer();
        public string name;
        public string assembly_name;

        /// <summary>
        /// Deserializes a JSON array into entries, filling name and assembly_name from matching
        /// keys.
        /// </summary>
        public static List<to_load> load(string path_to_settings_file)
        {
            var json = File.ReadAllText(path_to_settings_file);
            return serializer.Deserialize<List<to_load>>(json);
        }
        public static string build_std_path(string path_to_modules, string name) {
            path_to_modules = fix_last_slash(path_to_modules);
            // For example, C:\mods and name x give C:\mods\x\ext\amod.x.dll.
            return path_to_modules + name + "\\ext\\amod." + name + ".dll";
        }
        public static string fix_last_slash(string path_to_modules)
        {
            // An empty path has no last character, so this index of -1 throws.
            var last_char = path_to_modules[path_to_modules.Length - 1];
            if ('\\' != last_char) {
                path_to_modules += "\\";
            }
            return path_to_modules;
        }
    }
}
