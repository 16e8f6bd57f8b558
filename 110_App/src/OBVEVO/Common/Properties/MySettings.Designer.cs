using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Configuration;
using System.Diagnostics;

namespace OBVEVO.Common.Properties
{
    [GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    internal sealed class MySettings : ApplicationSettingsBase
    {
        private static MySettings defaultInstance = (MySettings)Synchronized(new MySettings());

        public MySettings()
        {
        }

        public static MySettings Default
        {
            get { return defaultInstance; }
        }

        [UserScopedSetting]
        [SettingsProvider(typeof(AmaCore.XmlSettingsProvider))]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        [SettingsManageability(SettingsManageability.Roaming)]
        public string DBPATH
        {
            get { return (string)this["DBPATH"]; }
            set { this["DBPATH"] = value; }
        }

        [UserScopedSetting]
        [SettingsProvider(typeof(AmaCore.XmlSettingsProvider))]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        [SettingsManageability(SettingsManageability.Roaming)]
        public string REPLICADBPATH
        {
            get { return (string)this["REPLICADBPATH"]; }
            set { this["REPLICADBPATH"] = value; }
        }

        [UserScopedSetting]
        [SettingsProvider(typeof(AmaCore.XmlSettingsProvider))]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        [SettingsManageability(SettingsManageability.Roaming)]
        public string FMPATH
        {
            get { return (string)this["FMPATH"]; }
            set { this["FMPATH"] = value; }
        }

        [UserScopedSetting]
        [SettingsProvider(typeof(AmaCore.XmlSettingsProvider))]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        public string DBTYPE
        {
            get { return (string)this["DBTYPE"]; }
            set { this["DBTYPE"] = value; }
        }

        [UserScopedSetting]
        [SettingsProvider(typeof(AmaCore.XmlSettingsProvider))]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        public string DBSERVER
        {
            get { return (string)this["DBSERVER"]; }
            set { this["DBSERVER"] = value; }
        }

        [UserScopedSetting]
        [SettingsProvider(typeof(AmaCore.XmlSettingsProvider))]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        public string DBPORT
        {
            get { return (string)this["DBPORT"]; }
            set { this["DBPORT"] = value; }
        }

        [UserScopedSetting]
        [SettingsProvider(typeof(AmaCore.XmlSettingsProvider))]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        public string DBNAME
        {
            get { return (string)this["DBNAME"]; }
            set { this["DBNAME"] = value; }
        }

        [UserScopedSetting]
        [SettingsProvider(typeof(AmaCore.XmlSettingsProvider))]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        public string DBUSER
        {
            get { return (string)this["DBUSER"]; }
            set { this["DBUSER"] = value; }
        }

        [UserScopedSetting]
        [SettingsProvider(typeof(AmaCore.XmlSettingsProvider))]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        public string DBPASSWORD
        {
            get { return (string)this["DBPASSWORD"]; }
            set { this["DBPASSWORD"] = value; }
        }

        [UserScopedSetting]
        [DebuggerNonUserCode]
        [DefaultSettingValue("True")]
        public bool USEANALITYCS
        {
            get { return (bool)this["USEANALITYCS"]; }
            set { this["USEANALITYCS"] = value; }
        }

        [UserScopedSetting]
        [SettingsProvider(typeof(AmaCore.XmlSettingsProvider))]
        [DebuggerNonUserCode]
        [DefaultSettingValue("False")]
        public bool SSL
        {
            get { return (bool)this["SSL"]; }
            set { this["SSL"] = value; }
        }
    }
}
