/*
 * Holds the add-in's settings in one shared instance: each settable property stores its value in a
 * private hashtable under a fixed string key, while ProgId and OnAction are computed from
 * AddinName on every read.
 */
using System;
using System.Collections;

namespace GALRIRIX.ReportLib.OfficeAddin
{
    public sealed class PluginConfig
    {
        private Hashtable _ht;

        private PluginConfig()
        {
            _ht = new Hashtable();
        }
        public static readonly PluginConfig TheInstance = new PluginConfig();

        public string AppPrefix
        {
            set { _ht[_appfx] = value; }
            // Reads as null until set, because a missing hashtable key returns null.
            get { return (string)_ht[_appfx]; }
        }
        public string ProgId
        {
            get { return AddinName + ".OfficeConnection"; }
        }
        public string OnAction
        {
            get
            {
                // For an AddinName of "X", ProgId is "X.OfficeConnection" and this returns
                // "!<X.OfficeConnection>".
                return "!" + "<" + ProgId + ">";
            }
        }
        public string AddinName
        {
            set { _ht[_addinName] = value; }
            get { return (string)_ht[_addinName]; }
        }
        public string BarName
        {
            set { _ht[_barName] = value; }
            get { return (string)_ht[_barName]; }
        }
        public string BarKey
        {
            set { _ht[_barKey] = value; }
            get { return (string)_ht[_barKey]; }
        }
        public Type AddinType
        {
            set { _ht[_barType] = value; }
            get { return (Type)_ht[_barType]; }
        }
        private const string _appfx = "app_prefix";
        private const string _addinName = "addin_name";
        private const string _barKey = "bar_key";
        private const string _barName = "bar_name";
        private const string _barType = "bar_type";
    }
}
