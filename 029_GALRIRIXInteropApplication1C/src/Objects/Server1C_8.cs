/*
 * Server for 8.x COM connectors. Initialize calls the connector's Connect and then uses the
 * returned connection as m_Value, so later calls go to that connection. Metadata and the catalog
 * collection are kept as named children and reused. Catalog references are built from the catalog
 * collection, and static helpers make late-bound reflection calls on any object.
 */
using System;
using System.Reflection;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Класс для объектов с общими параметрами (для 1С8.0, 1С8.1)
	/// </summary>
	public class Server1C_8 : Server1CBase
	{
		/// <summary>
		/// Server1C_81 reaches the internal constructor with its own ProgID.
		/// </summary>
		public Server1C_8() : base("v8.COMConnector"){}

		internal Server1C_8(string COMstr) : base(COMstr){}

		/// <summary>
		/// Each constant is used both as the host property name and as the cached child's name.
		/// </summary>
		public const string APP1C_META_DATA="Метаданные";
		public const string APP1C_CATALOGS="Справочники";
		public const string APP1C_COLUMS="Реквизиты";

		public override bool Initialize(bool ShowSplash, bool Monopoly, string ConnectionString)
		{
			// ShowSplash and Monopoly are not used; only the connection string goes to Connect.
			object connection = InvokeMethod("Connect", ConnectionString);
			bool connect = connection != null;
			if(!connect)
			{
				System.Runtime.InteropServices.Marshal.ReleaseComObject(m_Value);
				GC.Collect();
				GC.SuppressFinalize(this);
			}
			// This runs on failure too, so m_Value is then null.
			m_Value = connection;
			return connect;
		}
		public override Interfaces.IMetadata CreateMetadata()
		{
			// Кеширование
			Metadata meta = GetChild(APP1C_META_DATA) as Metadata;
			if(meta==null)
			{
				meta = new Metadata(APP1C_META_DATA, this);
				meta.Update(GetProperty(Server1C_8.APP1C_META_DATA));
			}
			return meta;				
		}

		private Enum80 GetCatalogs()
		{
			// Кеширование
			Enum80 cats = GetChild(APP1C_CATALOGS) as Enum80;
			if(cats==null)
			{
				cats = new Enum80(APP1C_CATALOGS, this);
				cats.Update(GetProperty(Server1C_8.APP1C_CATALOGS));
			}
			return cats;				
		}

		/// <summary>
		/// Reference80 keeps the name so that its selection child is named per catalog.
		/// </summary>
		public override Interfaces.IReference CreateReference(string name)
		{
			return new Objects.Reference80(name, this).Update(GetCatalogs().GetProperty(name)) as Interfaces.IReference;
		}

		public Interfaces.IReference CreateReference(string name, bool queried)
		{
			if(queried)
			{
				return new Objects.QueriedReference(name, this).Update(GetCatalogs().GetProperty(name)) as Interfaces.IReference;
			}
			else
			{
				return this.CreateReference(name);
			}
		}

		internal override object CreateObject(string key)
		{
			// The connection's NewObject creates a host object by name, called through the Type
			// captured in the constructor.
			return m_Type.InvokeMember("NewObject", BindingFlags.InvokeMethod, null, m_Value, new object[]{key});
		}

		public static object GetPropertyForObject(object target, string memberName)
		{
			return InvokeMemberForObject(target, memberName, System.Reflection.BindingFlags.GetProperty,new object[0]);
		}
		public static object InvokeMethodForObject(object target, string memberName)
		{
			return InvokeMethodForObject(target, memberName, new object[0]);
		}
		public static object InvokeMethodForObject(object target, string memberName, object[] args)
		{
			return InvokeMemberForObject(target, memberName, System.Reflection.BindingFlags.InvokeMethod, args);
		}

		private static object InvokeMemberForObject(object target, string memberName, BindingFlags bindingFlags, object[] args)
		{
			Type type;
			// A null target throws NullReferenceException here.
			type = target.GetType();
			return type.InvokeMember(memberName, bindingFlags, null, target, args);
		}

		public static object SetPropertyForObject(object target, string memberName, object[] args)
		{
			Type type;
			type = target.GetType();
			return type.InvokeMember(memberName, BindingFlags.SetProperty, null, target, args);
		}
	}
}
