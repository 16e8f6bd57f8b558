/*
 * Newtonsoft.Json binder that writes only a type's short name, with no assembly, and when reading
 * looks that name up in Types.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;

namespace Reports2;

public class TypeNameBinder : ISerializationBinder
{
	private IList<Type> types;

	public IList<Type> Types
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return types;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			types = value;
		}
	}

	public Type BindToType(string assemblyName, string typeName)
	{
		// Ignores assemblyName. No match returns null, and two types sharing a Name make
		// SingleOrDefault throw.
		return this.Types.SingleOrDefault((Type t) => t.Name == typeName);
	}

	public void BindToName(Type serializedType, out string assemblyName, out string typeName)
	{
		assemblyName = null;
		typeName = serializedType.Name;
	}
}
