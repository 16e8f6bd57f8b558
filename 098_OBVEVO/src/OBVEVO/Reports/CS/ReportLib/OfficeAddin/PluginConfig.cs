/*
 * Holds the add-in's process-wide settings in one shared instance, storing each value in a
 * hashtable under a fixed key, so a setting that was never assigned reads back as null. The add-in
 * name, toolbar name, toolbar key and add-in type need to be set before the toolbar is built,
 * because PluginWord and ToolBarHelper read them from TheInstance. ProgId and OnAction are derived
 * on every read: an add-in name "Demo" gives "Demo.OfficeConnection" and
 * "!<Demo.OfficeConnection>".
 */
using System;
using System.Collections;

namespace OBVEVO.Reports.CS.ReportLib.OfficeAddin
{
    public sealed class PluginConfig
    {
        private Hashtable _ht;

        public static readonly PluginConfig TheInstance = new PluginConfig();

        private const string _appfx = "app_prefix";
        private const string _addinName = "addin_name";
        private const string _barKey = "bar_key";
        private const string _barName = "bar_name";
        private const string _barType = "bar_type";
        private PluginConfig()
        {
            _ht = new Hashtable();
        }

        public string AppPrefix
        {
            get
            {
                return (string) _ht[_appfx];
            }
            set
            {
                _ht[_appfx] = value;
            }
        }

        public String ProgId
        {
            get
            {
                return AddinName + ".OfficeConnection";
            }
        }

        /// <summary>
        /// Every button created by ToolBarHelper is given this same value, which points Office at
        /// the add-in through its ProgId.
        /// </summary>
        public string OnAction
        {
            get
            {
                return "!<" + ProgId + ">";
            }
        }

        public string AddinName
        {
            get
            {
                return (string) _ht[_addinName];
            }
            set
            {
                _ht[_addinName] = value;
            }
        }

        public string BarName
        {
            get
            {
                return (string) _ht[_barName];
            }
            set
            {
                _ht[_barName] = value;
            }
        }

        public string BarKey
        {
            get
            {
                return (string) _ht[_barKey];
            }
            set
            {
                _ht[_barKey] = value;
            }
        }

        /// <summary>
        /// The images on the buttons are looked up in this type's assembly; the type is stored
        /// under the bar_type key.
        /// </summary>
        public Type AddinType
        {
            get
            {
                return (Type) _ht[_barType];
            }
            set
            {
                _ht[_barType] = value;
            }
        }
    }
}
