/*
 * Opens the file at path in a COM application created from a class ID. It then either removes the
 * document's protection or protects it so that it allows only reading, and saves it. The finally
 * block quits the application and releases its COM wrapper whether the work succeeds or throws.
 */
namespace App.Appointments
{
	using System;
	using System.Runtime.InteropServices;
	using App.Elements;
	using App.Resources;

	public class WordDocumentProtector
	{
		public static void ProtectDocument(string path, bool unprotect)
		{
			SpreadsheetDocument2 application = (SpreadsheetDocument2)Activator.CreateInstance(Marshal.GetTypeFromCLSID(new Guid(StringTable.BkZ())));
			object fileName;
			object arg1;
			object arg2;
			object arg3;
			object arg4;
			object arg5;
			object arg6;
			object arg7;
			object arg8;
			object arg9;
			object arg10;
			object arg11;

			try
			{
				Licensing.f documents = application.a;
				fileName = path;
				// Every optional parameter of Open gets Type.Missing so the COM side applies its
				// defaults; the arguments are variables because the interop call takes them by
				// reference.
				arg1 = Type.Missing;
				arg2 = Type.Missing;
				arg3 = Type.Missing;
				arg4 = Type.Missing;
				arg5 = Type.Missing;
				arg6 = Type.Missing;
				arg7 = Type.Missing;
				arg8 = Type.Missing;
				arg9 = Type.Missing;
				arg10 = Type.Missing;
				arg11 = Type.Missing;
				TableSection document = documents.Open(ref fileName, ref arg1, ref arg2, ref arg3, ref arg4, ref arg5, ref arg6, ref arg7, ref arg8, ref arg9, ref arg10, ref arg11);

				if (unprotect)
				{
					arg11 = Type.Missing;
					((Licensing.U)document).Unprotect(ref arg11);
				}
				else
				{
					Licensing.R protection = Licensing.R.wdAllowOnlyReading;
					arg11 = Type.Missing;
					arg10 = Type.Missing;
					((Licensing.U)document).Protect(protection, ref arg11, ref arg10);
				}
				
				document.Save();
			}
			catch (Exception ex)
			{
				throw ex;
			}
			finally
			{
				arg10 = Type.Missing;
				arg11 = Type.Missing;
				arg9 = Type.Missing;
				((Licensing.t)application).Quit(ref arg10, ref arg11, ref arg9);
				Marshal.ReleaseComObject(application);
			}
		}
	}
}
