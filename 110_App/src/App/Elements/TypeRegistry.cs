/*
 * Maps lowercased keys to types, and each Resolve creates a fresh instance of the bound type
 * through its parameterless constructor. An unbound key passes null to Activator.CreateInstance,
 * which throws ArgumentNullException.
 */
using System;
using System.Collections;
using App.Appointments;

namespace App.Elements
{
    public sealed class TypeRegistry : IBinder
    {
        public static readonly TypeRegistry Instance = new TypeRegistry();
        private Hashtable types;

        private TypeRegistry()
        {
            types = new Hashtable();
        }

        public void Bind(string key, Type type)
        {
            types[key.ToLower()] = type;
        }

        public IHierarchyNode Resolve(string key)
        {
            return (IHierarchyNode)Activator.CreateInstance((Type)types[key.ToLower()]);
        }
    }
}
