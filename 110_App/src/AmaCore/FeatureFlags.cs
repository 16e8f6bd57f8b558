/*
 * Holds four public static boolean flags, all false at start, that any code can read or overwrite
 * directly; nothing here guards concurrent writes.
 */
using System;

using System.Runtime.InteropServices;



namespace AmaCore;



	[Microsoft.VisualBasic.CompilerServices.StandardModule()]
	[ComVisibleAttribute(true)]
	public sealed class FeatureFlags
	{
		public static bool IsFeatureEnabled = false;

		public static bool IsTrialMode = false;

		public static bool IsDemoMode = false;

		[ObsoleteAttribute("Данная редакция является архивной и постепенно она будет удаляться из программы, используйте свойство g_IsProPlus")]
		public static bool IsProPlus = false;
	}
