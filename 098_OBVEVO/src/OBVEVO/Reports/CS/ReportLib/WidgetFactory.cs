using System;
using System.Collections;

namespace OBVEVO.Reports.CS.ReportLib
{
	public class WidgetFactory : IElementWidgetFactory
	{
		// *** Singleton Pattern Code Section ***
		// Returns public property to the only instance
		public static readonly WidgetFactory TheInstance = new WidgetFactory();

		// *** business code ***
		private Hashtable _widgets;

		// Private constructor prevents instatiation
		private WidgetFactory()
		{
			_widgets = new Hashtable();
		}

		public void Register(String key, Type widgetType)
		{
			_widgets[key]= widgetType;
		}

		/// <summary>
		/// An unregistered key gives a null type, so Activator.CreateInstance throws
		/// ArgumentNullException.
		/// </summary>
		public IElementWidget Produce(string key)
		{
			return( (IElementWidget) Activator.CreateInstance((Type)_widgets[key]) );
		}

	}
}
