/*
 * Plain data holder implementing IWho, carrying an error flag and a type string; the debugger
 * hides the backing fields, so only the properties are shown.
 */
using System;
using System.Diagnostics;

namespace GALRIRIX.Economic.Subjects
{
	public class Who : IWho
	{
		#region DataMembers
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool _Error;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string _Type;
		#endregion

		#region Properties
		public bool Error{ get { return (this._Error); }  set{ this._Error = value; } }
		
		public  string Type {get{return (_Type);} set{_Type = value;}}
		#endregion
	}
}
