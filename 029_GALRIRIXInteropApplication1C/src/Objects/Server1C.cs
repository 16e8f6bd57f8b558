using System;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Summary description for Server1C.
	/// </summary>
	public class Server1C : Server1CBase
	{
		protected Server1C(object parent): base(parent)
		{}

		/// <summary>
		/// Starts the server through the ProgID "v1centerprise.application".
		/// </summary>
		public Server1C():base("v1centerprise.application")
		{
		}

		/// <summary>
		/// The launch string is the connection string followed, after a space, by "/m " when Monopoly is set. An
		/// empty or null connection string adds nothing. When ShowSplash is false the third
		/// argument is "no_splash_show".
		/// </summary>
		public override bool Initialize(bool ShowSplash, bool Monopoly, string ConnectionString)
		{
			System.Text.StringBuilder programm = new System.Text.StringBuilder();
			if(ConnectionString!=null && ConnectionString.Length>0)
			{
				programm.Append(ConnectionString);
			}
			if(Monopoly)
			{
				if(programm.Length>0)
					programm.Append(' ');
				programm.Append("/m ");
			}
			bool Connect=(bool)InvokeMethod("Initialize", RMTrade, programm.ToString(), ShowSplash ? "" : "no_splash_show");
			// When start fails, the COM object is released and finalization of this wrapper is
			// suppressed.
			if(!Connect)
			{
				System.Runtime.InteropServices.Marshal.ReleaseComObject(m_Value);
				GC.Collect();
				GC.SuppressFinalize(this);
			}
			return Connect;
		}

		public override Interfaces.IMetadata CreateMetadata()
		{
			// Metadata is taken by evaluating the expression "metadata" on the platform.
			return new Objects.Metadata(this).Update(EvalExpr("metadata")) as Interfaces.IMetadata;					
		}

		public override object EvalExpr(string programm)
		{
			return InvokeMethod("EvalExpr", programm);
		}
		internal override object CreateObject(string key)
		{
			return InvokeMethod("CreateObject", key);			
		}

		/// <summary>
		/// The name is passed unchanged to the platform's CreateObject.
		/// </summary>
		public override Interfaces.IReference CreateReference(string name)
		{
			return new Reference(this).Update(CreateObject(name)) as Interfaces.IReference;
		}
	}
}
