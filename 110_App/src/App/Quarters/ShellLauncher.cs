/*
 * Opens files or documents through ShellExecute. Callers set the public fields, where verb
 * defaults to StringTable.BnA() and the Open, Edit, Explore, Find and Print constants name common
 * verbs, and then call Launch.
 */
using System;
using App.Resources;

namespace App.Quarters
{
	public class ShellLauncher
	{
		public const string Open = "open";
		public const string Edit = "edit";
		public const string Explore = "explore";
		public const string Find = "find";
		public const string Print = "print";

		public IntPtr owner;
		public string verb;
		public string Parameters;
		public string parameters;
		public string directory;
		public ShowMode showMode;

		public ShellLauncher()
		{
			owner = IntPtr.Zero;
			verb = StringTable.BnA();
			Parameters = StringTable.ao();
			parameters = StringTable.ao();
			directory = StringTable.ao();
			showMode = ShowMode.Normal;
		}

		public bool Launch()
		{
			// Parameters goes to ShellExecute's file argument and parameters to its parameters
			// argument; a return above 32 counts as success.
			return (int) NativeShell.ShellExecute(owner, verb, Parameters, parameters, directory, (int) showMode) > 32;
		}

		/// <summary>
		/// Some names share a value: Normal and ShowNormal are both 1, and ShowMaximized and
		/// Maximize are both 3.
		/// </summary>
		public enum ShowMode : int
		{
			Hide = 0,
			Normal = 1,
			ShowNormal = 1,
			ShowMinimized = 2,
			ShowMaximized = 3,
			Maximize = 3,
			ShowNoActivate = 4,
			Show = 5,
			Minimize = 6,
			ShowMinNoActive = 7,
			ShowNA = 8,
			Restore = 9,
			ShowDefault = 10
		}
	}
}
