/*
 * Acts as a Newtonsoft.Json binder that writes polymorphic type names as bare class names and
 * resolves them only against the KnownTypes list.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models.Settings
{
    /// <summary>
    /// Cериализация объектов JSON с полиморфных типом в .Net объекты
    /// </summary>
    public class OtherDataSerialization : Newtonsoft.Json.Serialization.ISerializationBinder
    {
        private IList<Type> _knownTypes;

        public IList<Type> KnownTypes
        {
            get { return _knownTypes; }
            set { _knownTypes = value; }
        }        

        /// <summary>
        /// Returns null for a name missing from the list and throws if two listed types share the
        /// same short name. KnownTypes must be set before any lookup.
        /// </summary>
        public Type BindToType(string assemblyName, string typeName)
        {
            return KnownTypes.SingleOrDefault(t => t.Name == typeName);
        }

        /// <summary>
        /// Leaves the assembly null, so only a short name such as "OtherDataKP" is written.
        /// </summary>
        public void BindToName(Type serializedType, out string assemblyName, out string typeName)
        {
            assemblyName = null;
            typeName = serializedType.Name;
        }
    }
}
