/*
 * Script-callable object handed to the items form's browser page at load; its two methods return
 * the form's items and its settings as JSON strings.
 */
using System.Windows.Forms;
using App.Clients;

namespace App.Bridge
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ScriptBridge2
	{
		private ItemsBrowserForm form;

		internal ScriptBridge2(ItemsBrowserForm owner)
		{
			form = owner;
		}

		public string GetItemsJson()
		{
			System.Web.Script.Serialization.JavaScriptSerializer javaScriptSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();
			return javaScriptSerializer.Serialize(form.items);
		}

		public string GetSettingsJson()
		{
			System.Web.Script.Serialization.JavaScriptSerializer javaScriptSerializer = new System.Web.Script.Serialization.JavaScriptSerializer();
			// FixBackgroundColor runs first, so the serialized settings reflect the form at the
			// moment of the call.
			form.settings.FixBackgroundColor(form);
			return javaScriptSerializer.Serialize(form.settings);
		}
	}
}
