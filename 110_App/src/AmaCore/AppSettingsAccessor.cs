/*
 * Exposes the project's settings through one static Settings property, which returns
 * OBVEVO.Common.Properties.MySettings.Default on each read; the class keeps no state of its own.
 */
using System.Runtime.CompilerServices;


using System.CodeDom.Compiler;

using System.Diagnostics;

using System.ComponentModel.Design;

using Microsoft.VisualBasic;

using Microsoft.VisualBasic.CompilerServices;



namespace AmaCore;





	[StandardModule()]
	[HideModuleName()]
	[DebuggerNonUserCode()]
	internal sealed class AppSettingsAccessor
	{


		[HelpKeyword("My.Settings")]
		internal static global::OBVEVO.Common.Properties.MySettings Settings
		{
			get
			{
				return global::OBVEVO.Common.Properties.MySettings.Default;
			}
		}
	}
