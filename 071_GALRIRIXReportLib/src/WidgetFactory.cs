using System;
using System.Collections;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Implementation of IElementWidgetFactory
	/// </summary>
	public class WidgetFactory: IElementWidgetFactory
	{
		private Hashtable _widgets;

		/// <summary>
		/// Disables direct instantation
		/// </summary>
		private WidgetFactory()
		{
			_widgets = new Hashtable();
		}
		/// <summary>
		/// Implementation of IElementWidgetFactory interface
		/// </summary>
		public void Register(string key, Type widgetType)
		{
			// Registering an existing key replaces the earlier type.
			_widgets[key] = widgetType;
		}
		/// <summary>
		/// Implementation of IElementWidgetFactory interface
		/// </summary>
		public IElementWidget Produce(string key)
		{
			// For an unregistered key the lookup yields null and Activator.CreateInstance throws
			// ArgumentNullException. Each call creates a new widget.
			return (IElementWidget) Activator.CreateInstance((Type) _widgets[key]);
		}
		/// <summary>
		/// Widget factory singleton instance
		/// </summary>
		public static readonly WidgetFactory TheInstance = new WidgetFactory();
	}
}
