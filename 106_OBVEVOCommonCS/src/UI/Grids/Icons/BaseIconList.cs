/*
 * Loads icon images embedded as manifest resources next to this class; the constants are the
 * resource file names of three arrow states.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace OBVEVO.Common.CS.UI.Grids.Icons
{
	public class BaseIconList
	{
		/// <summary>
		/// Вверх активна.
		/// </summary>
		public const System.String StartsWith = "up.png";
		/// <summary>
		/// Вверх и вниз активны.
		/// </summary>
		public const System.String IndexOf = "mid.png";
		/// <summary>
		/// Вниз активна.
		/// </summary>
		public const System.String EndsWith = "bot.png";

		public static Image LoadImage( string name )
		{
			Type ExecutingAssemblyType = new BaseIconList().GetType();
			// The name is resolved relative to this type's namespace; a missing resource gives
			// null instead of an exception.
			Stream IconStream = ExecutingAssemblyType.Assembly.GetManifestResourceStream( ExecutingAssemblyType , name );
			
			if ( IconStream == null )
			{
				return null;
			}

			return Image.FromStream( IconStream );
		}

		private BaseIconList()
		{
		}
	}
}
