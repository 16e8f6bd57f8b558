/*
 * Thin late-bound wrappers over Excel COM objects. Each call goes through reflection InvokeMember
 * with a fixed culture, and each navigation method returns a new wrapper that owns a newly
 * obtained COM reference. Callers dispose these wrappers one level at a time. ExcelApplication
 * starts Excel and takes the culture from Excel's UI language. Every wrapper reuses that culture,
 * and ThreadCultureBookmark can set it on the current thread for the length of a using block.
 */
using System;
using System.Globalization;
using System.Reflection;
using System.Runtime.InteropServices;
using Excel;

namespace GALRIRIX.Economic.Import.Xls
{
	public class ComObjectWrapper : IDisposable
	{
		public CultureInfo m_Culture;
        public object m_Object;
		public Type m_Type;

		/// <summary>
		/// obj must be non-null, since its runtime type is read at once; that type is used for
		/// every later InvokeMember call.
		/// </summary>
		public ComObjectWrapper(CultureInfo culture, object obj)
		{
			m_Culture = culture;
			m_Object = obj;
			m_Type = m_Object.GetType();
		}

		/// <summary>
		/// Releases the COM reference once; the field is nulled, so a second Dispose does nothing.
		/// </summary>
		public void Dispose()
		{
			if (m_Object != null)
			{
				Marshal.ReleaseComObject(m_Object);
				m_Object = null;
			}
		}
 
		/// <summary>
		/// Property reads pass the stored culture, so Excel parses and formats values the same way
		/// on every call.
		/// </summary>
		public object MemberGet(string name)
		{
			return m_Type.InvokeMember(name, BindingFlags.GetProperty, null, m_Object, null, m_Culture);
		}

		public object MemberGet(string name, object arg)
		{
			return m_Type.InvokeMember(name, BindingFlags.GetProperty, null, m_Object, new object[] { arg }, m_Culture);
		}

		public object MemberGet(string name, object[] args)
		{
			return m_Type.InvokeMember(name, BindingFlags.GetProperty, null, m_Object, args, m_Culture);
		}
	}

	public class ExcelSpecialCells : ComObjectWrapper
	{
		public ExcelSpecialCells(CultureInfo culture, object cells)
			: base(culture, cells)
		{
		}

		public int Row() 
		{ 
			return (int) MemberGet("Row"); 
		}

		public int Column() 
		{ 
			return (int) MemberGet("Column"); 
		}
	}

	public class ExcelRange : ComObjectWrapper
	{
		public ExcelRange(CultureInfo culture, object range) : base(culture, range) { }

		public object[,] Value() 
		{
			return (object[,])MemberGet("Value");
		}
		public object[,] Value2() 
		{
			return (object[,])MemberGet("Value2");
		}
	}

	public class ExcelCells : ComObjectWrapper
	{
		public ExcelCells(CultureInfo culture, object cells)
			: base(culture, cells)
		{ }

		public ExcelSpecialCells SpecialCells(XlCellType ctype) 
		{
			// Type.Missing leaves the optional second argument of SpecialCells at its default.
			return new ExcelSpecialCells(this.m_Culture, MemberGet("SpecialCells", new object[] { ctype, Type.Missing }));
		}

		public ExcelRange Range(string a1, string a2) 
		{
			return new ExcelRange(this.m_Culture, MemberGet("Range", new object[] {a1, a2}));
		}
	}

	public class ExcelSheet : ComObjectWrapper
	{
		public ExcelSheet(CultureInfo culture, object sheet)
			: base(culture, sheet)
		{ }

		public string Name() 
		{
			return (string) MemberGet("Name");
		}

		public ExcelCells Cells() 
		{
			return new ExcelCells(this.m_Culture, MemberGet("Cells"));
		}
	}

	public class ExcelSheets : ComObjectWrapper
	{
		public ExcelSheets(CultureInfo culture, object sheets)
			: base(culture, sheets)
		{ }

		public int Count() 
		{
			return (int)MemberGet("Count");
		}
		public ExcelSheet Item(int i)
		{
			// Callers pass a zero-based index, and Excel's Item is one-based; for example, i = 0
			// asks Excel for sheet 1.
			return new ExcelSheet(this.m_Culture, MemberGet("Item", i + 1));
		}
	}

	public class ExcelWorkbook : ComObjectWrapper
	{
		public ExcelWorkbook(CultureInfo culture, object workbook)
			: base(culture, workbook)
		{ }

		public ExcelSheets Sheets() 
		{
			return new ExcelSheets(this.m_Culture, MemberGet("Sheets"));
		}
	}

	public class ExcelWorkbooks : ComObjectWrapper
	{
		public ExcelWorkbooks(CultureInfo culture, object workbooks)
			: base(culture, workbooks)
		{ }

		public void Close() 
		{
			MemberGet("Close");
		}

		public ExcelWorkbook OpenWorkbook(string FileName)
		{
			// Closes whatever workbooks are already open in this Excel instance before opening the
			// file, passing Type.Missing for all twelve optional Open arguments.
			this.Close();
			return new ExcelWorkbook(
				this.m_Culture,
				MemberGet("Open", new object[] { FileName, 
					Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing,
					Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing,
					Type.Missing, Type.Missing }));	
		}
	}

	public class ExcelApplication : IDisposable
	{
		CultureInfo m_Culture;
		dynamic m_Application;
        private Type m_Type;

		/// <summary>
		/// Starts Excel through its ProgId. The culture used for every late-bound call is the
		/// culture of the Excel UI language.
		/// </summary>
		public ExcelApplication()
		{
			this.m_Application = Microsoft.VisualBasic.Interaction.CreateObject("Excel.Application");
			this.m_Type = this.m_Application.GetType();
			
			// The UI language ID read here is used as a culture identifier for CultureInfo.
			int msoLangID = this.m_Application.LanguageSettings[Office.MsoAppLanguageID.msoLanguageIDUI];
			this.m_Culture = new CultureInfo(msoLangID);
		}

		public ExcelWorkbooks Workbooks()
		{
			return new ExcelWorkbooks(this.m_Culture, this.m_Type.InvokeMember("Workbooks", 
				BindingFlags.GetProperty, null, this.m_Application, null, this.m_Culture));
		}

		public bool DisplayAlerts
		{
            set
            {
                this.m_Type.InvokeMember("DisplayAlerts", BindingFlags.SetProperty, null, this.m_Application, new object[] { value }, this.m_Culture);
            }
		}

		/// <summary>
		/// Meant for a using block: the current thread runs with Excel's culture until the returned
		/// object is disposed.
		/// </summary>
		public IDisposable BookmarkThreadCulture()
		{
			return new ThreadCultureBookmark(this.m_Culture);
		}

		/// <summary>
		/// Closes the workbooks, then quits Excel, then releases the COM object. The nested finally
		/// blocks make each later step run even when an earlier one throws.
		/// </summary>
		public void Dispose()
		{
			if (this.m_Application != null)
			{
				try
				{
					using (ExcelWorkbooks workbooks = Workbooks())
						workbooks.Close();
				}
				finally
				{
					try
					{
						this.m_Application.Quit();
					}
					finally
					{
						try
						{
							Marshal.ReleaseComObject(this.m_Application);
						}
						finally
						{
							this.m_Application = null;
							// Collect, wait for finalizers, then collect again, so finalizable COM
							// wrappers that are no longer referenced are finalized and their
							// references dropped.
							GC.Collect(GC.MaxGeneration);
							GC.WaitForPendingFinalizers();
							GC.Collect(GC.MaxGeneration);
						}
					}
				}
			}
		}
		
		#region Nested Classes

        /// <summary>
        /// Saves the current thread and its culture, sets the new culture, and restores the saved
        /// culture on that same thread when disposed.
        /// </summary>
        class ThreadCultureBookmark : IDisposable
        {
            System.Threading.Thread m_CurrentThread; CultureInfo m_CurrentCulture;
            public ThreadCultureBookmark(CultureInfo culture)
            {
                this.m_CurrentThread = System.Threading.Thread.CurrentThread;
                this.m_CurrentCulture = m_CurrentThread.CurrentCulture;
                this.m_CurrentThread.CurrentCulture = culture;
            }

            public void Dispose()
            {
                // The saved culture is nulled after restoring, so only the first Dispose changes
                // the thread's culture.
                if (this.m_CurrentCulture != null)
                {
                    this.m_CurrentThread.CurrentCulture = this.m_CurrentCulture;
                    this.m_CurrentCulture = null;
                }
            }
        }
		#endregion
	}
}
