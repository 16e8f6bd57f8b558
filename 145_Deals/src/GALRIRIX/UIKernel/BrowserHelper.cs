/*
 * Static helpers for a WinForms WebBrowser page. They compute an element's position in document
 * coordinates, attach click handlers without duplicating them, add external script tags to the
 * page head, read named properties of script objects by late binding, and call one page function.
 * GetLinkPointForMenu builds on GetAbsoluteRectangle and returns the bottom-left corner of an
 * element.
 */
using System.Reflection;
using System.Windows.Forms;
using log4net;
using System.Drawing;

namespace GALRIRIX.UIKernel
{
    public class BrowserHelper
    {
        private static ILog log = LogManager.GetLogger(typeof(BrowserHelper));

           
        public static Point GetLinkPointForMenu(HtmlElement element)
        {
            Rectangle rect = GetAbsoluteRectangle(element);
            // The bottom-left corner places the point directly under the element.
            return (new Point(rect.Left, rect.Bottom));
        }

        /* Method calculates document coordinates of specified html element */
        public static Rectangle GetAbsoluteRectangle(HtmlElement element)
        {
            Rectangle rect = element.OffsetRectangle;
            // OffsetRectangle is relative to the offset parent, so the loop adds each ancestor's
            // left and top. For example, an element at (5,10) inside a parent at (100,200) that
            // has no further parent ends up at (105,210).
            for (HtmlElement parent_element = element.OffsetParent; parent_element != null; parent_element = parent_element.OffsetParent)
            {
                Rectangle parent = parent_element.OffsetRectangle;
                rect.Offset(parent.Left, parent_element.OffsetRectangle.Top);
            }
            return (rect);
        }

        /* method set link handler. this method protect from multicreation*/
        public static void SafeSetLinkHandler(HtmlElement link, HtmlElementEventHandler handler)
        {
            // Removing before adding leaves exactly one subscription of this handler however many
            // times the method runs; removing a handler that is not attached has no effect.
            link.Click -= handler;
            link.Click += handler;
        }
       


        public static void LoadJavascriptFromFile(string extension_file_path, HtmlDocument document)
        {
            HtmlElementCollection collection = document.GetElementsByTagName("head");
            HtmlElement script_el = document.CreateElement("script");
            script_el.SetAttribute("type", "text/javascript");
            script_el.SetAttribute("src", extension_file_path);
            // The script element is appended to the first head element, and the browser then
            // fetches the file from the src path.
            collection[0].AppendChild(script_el);
        }


        public static object GetJSField(object js_res, string field_name)
        {
            // Gets a property by reflection.
            return js_res.GetType().InvokeMember(field_name, BindingFlags.GetProperty, null, js_res, new object[] { });
        }

        public static void SendPriceRequest(HtmlDocument doc) 
        {
            // No arguments are passed, and the script's return value is discarded.
            doc.InvokeScript("cpw_meo_arm_SendPriceRequest");
        }

       
    }
}
