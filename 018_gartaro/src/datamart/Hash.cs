using System;
using System.Security.Cryptography;

namespace gartaro.datamart
{
	/// <summary>
	/// Digests by which the exchange tells changed objects and documents from those the data mart already holds.
	/// </summary>
	public static class Hash
	{
		/// <summary>
		/// MD5 of the data as lowercase hex.
		/// </summary>
		public static string md5(byte[] data)
		{
			using (MD5 hasher = MD5.Create())
			{
				return BitConverter.ToString(hasher.ComputeHash(data)).Replace("-", "").ToLowerInvariant();
			}
		}
	}
}
