/*
 * Maps the platform and version numbers in Environment.OSVersion to a WindowsVersion member and
 * returns it as an int, throwing when no case matches. It also turns a byte array into uppercase
 * hexadecimal text.
 */
namespace OBVEVO.Common.CS
{
	using System;

	public class SystemUtils
	{
		/// <summary>
		/// GetWindowsVersion returns these members cast to int, so callers get their position in
		/// this list. Reordering or inserting members changes the numbers returned.
		/// </summary>
		public enum WindowsVersion
		{
			Windows95,
			Windows98,
			Windows98SE,
			WindowsMe,
			WindowsNT351,
			WindowsNT40,
			Windows2000,
			WindowsXP,
			Windows2003,
			WindowsVista
		}

		/// <summary>
		/// The outer switch picks the platform. The Win32Windows branch reads Minor (0, 10, 90).
		/// The Win32NT branch reads Major, and splits Major 5 by Minor. For example, NT 5.1 returns
		/// (int)WindowsVersion.WindowsXP, which is 7, while NT 6 returns WindowsVista whatever its
		/// Minor is.
		/// </summary>
		public static int GetWindowsVersion()
		{
			OperatingSystem os = Environment.OSVersion;
			PlatformID pid = os.Platform;

			switch(pid)
			{
				case PlatformID.Win32Windows:
				{
					switch(os.Version.Minor)
					{
						case 0:
						{
							return (int)WindowsVersion.Windows95;
						}
						case 10:
						{
							if(os.Version.Revision.ToString() == "2222A")
							{
								return (int)WindowsVersion.Windows98SE;
							}
							else
							{
								return (int)WindowsVersion.Windows98;
							}
						}
						case 90:
						{
							return (int)WindowsVersion.WindowsMe;
						}
					}
					// An unlisted Minor leaves the inner switch and reaches the exception at the
					// end.
					break;
				}
				
				case PlatformID.Win32NT:
				{
					switch(os.Version.Major)
					{
						case 3:
						{
							return (int)WindowsVersion.WindowsNT351;
						}

						case 4:
						{
							return (int)WindowsVersion.WindowsNT40;
						}

						case 5:
						{
							switch(os.Version.Minor)
							{
								case 0:
							{
								return (int)WindowsVersion.Windows2000;
							}
								case 1:
							{
								return (int)WindowsVersion.WindowsXP;
							}
								case 2:
							{
								return (int)WindowsVersion.Windows2003;
							}
							}
							break;
						}
						case 6:
						{
							return (int)WindowsVersion.WindowsVista;
						}
					}
					break;
				}//end NT 
			}//end switch

			throw new Exception("Failed to determine Windows version");
		}

		/// <summary>
		/// Each byte becomes two uppercase hex digits, so {0x0A, 0xFF} gives "0AFF" and an empty
		/// array gives "". A null array throws when Length is read.
		/// </summary>
		public static string ByteArrayToString(byte[] arrInput)
		{
			System.Text.StringBuilder sOutput = new System.Text.StringBuilder(arrInput.Length);
			for (int i=0; i < arrInput.Length; i++)
			{
				sOutput.Append(arrInput[i].ToString("X2"));
			}
			return sOutput.ToString();
		}
	}
}
