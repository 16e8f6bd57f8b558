/*
 * Rewrites DocumentScan file paths in place, turning local paths into absolute URI strings and
 * back again. The scan control uses this to send URIs to its page and to pass local paths to the
 * repository.
 */
using System;
using System.Linq;
using OBVEVO.Domain.DocumentScans;

namespace Efrsb.Messages
{
	internal static class ScanPathNormalizer
	{
		public static void NormalizeScanList(DocumentScanList documentScanList)
		{
			// A null list, a null DocumentsList or an empty list returns without changes.
			if (documentScanList?.DocumentsList == null || (documentScanList.DocumentsList.Any() != true))
			{
				return;
			}

			foreach (DocumentScan documentScan in documentScanList.DocumentsList)
			{
				NormalizeScan(documentScan);
			}
		}

		public static void NormalizeScan(DocumentScan documentScan)
		{
			documentScan.FilePath = ToAbsoluteUri(documentScan.FilePath);
		}

		public static string ToAbsoluteUri(string filePath)
		{
			return new Uri(filePath).ToString();
		}

		public static void ToLocalScanList(DocumentScanList documentScanList)
		{
			if (documentScanList?.DocumentsList == null || (documentScanList.DocumentsList.Any() != true))
			{
				return;
			}

			foreach (DocumentScan documentScan in documentScanList.DocumentsList)
			{
				ToLocalScan(documentScan);
			}
		}

		public static void ToLocalScan(DocumentScan documentScan)
		{
			documentScan.FilePath = ToLocalPath(documentScan.FilePath);
		}

		public static string ToLocalPath(string filePath)
		{
			return new Uri(filePath).LocalPath;
		}
	}
}
