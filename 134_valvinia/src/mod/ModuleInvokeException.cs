/*
 * Wraps an exception raised by a loaded module, keeping the module's short name and class name,
 * and the original exception as the inner exception.
 */
namespace valvinia.mod
{
    using System;


    public class ModuleInvokeException : Exception
    {
        public string ClassName { get; private set; }

        public string ModuleName { get; private set; }


        public ModuleInvokeException(string moduleClassName, string moduleName, string message, Exception innerException)
            : base(message, innerException)
        {
            ClassName = moduleClassName;
            ModuleName = moduleName;
        }
    }
}
