/*
 * Hands every caller the same static WinForms ApplicationContext, created once; the private
 * constructor stops anyone from creating holder instances.
 */
using System.Windows.Forms;

using System.Runtime.InteropServices;



namespace AmaCore;



	[ComVisibleAttribute(true)]
	public class AppContextHolder
	{
        private static ApplicationContext context = new();
        private AppContextHolder() :base()
        {
        }
        public static ApplicationContext Context()
        {
            return context;
        }
    }
