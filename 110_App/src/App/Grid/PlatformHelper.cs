/*
 * Maps the running OS platform and version to a small integer code, and turns a byte array into
 * text with one formatted entry per byte. Both are static helpers with no shared state.
 */
using System;
using App.Resources;

namespace App.Grid
{
	public class PlatformHelper
	{
		public enum Stage
		{
			Start = 0,
			StartAlt = 1,
			Second = 2,
			SecondAlt = 3,
			Third = 4,
			ThirdAlt = 5,
			Fourth = 6,
			FourthAlt = 7,
			Fifth = 8,
			FifthAlt = 9
		}

		/// <summary>
		/// Returns a code for the current Windows version.
		/// </summary>
		/// <returns>Version code</returns>
		public static int GetWindowsVersionCode()
		{
			OperatingSystem os    = Environment.OSVersion;
			PlatformID id = os.Platform;
			int nBuildNumber;

			// Any platform, major or minor number not matched below reaches the exception; for
			// example, NT major 5 minor 3 leaves both switches and throws.
			switch (id)
			{
				case PlatformID.Win32Windows:
				{
					switch(os.Version.Minor)
					{
						case 0:
							return 0;
						case 10:
							nBuildNumber = os.Version.Revision;
							// The revision is compared as text, so only an exact string match
							// yields 2.
							if (nBuildNumber.ToString() == StringTable.CachedString1058())
							{
								return 2;
							}
							return 1;
						case 90:
							return 3;
					}
					break;
				}
				case PlatformID.Win32NT:
				{
					switch(os.Version.Major)
					{
						case 3:
							return 4;
						case 4:
							return 5;
						case 5:
							switch(os.Version.Minor)
							{
								case 0:
									return 6;
								case 1:
									return 7;
								case 2:
									return 8;
							}
							break;
						case 6:
							return 9;
					} //switch
					break;
				} //case PlatformID.Win32NT
			} //switch
			throw new Exception(StringTable.UnknownOsMessage());
		} //GetWindowsVersionCode


		/// <summary>
		/// Prints every byte value in a hex string.
		/// </summary>
		/// <param name="data"></param>
		/// <returns></returns>
		public static string ToHexString(byte[] data)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder(data.Length);

			// Bytes are appended in array order, and an empty array returns an empty string.
			for (int i = 0; i < data.Length; i++)
			{
				sb.Append(data[i].ToString(StringTable.ByteFormat()));
			}
			return sb.ToString();
		}
	}
}
