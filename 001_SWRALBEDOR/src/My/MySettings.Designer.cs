using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Configuration;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;

namespace SWRALBEDOR.My
{
    [GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.12.0.0")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    internal sealed class MySettings : ApplicationSettingsBase
    {
        private static MySettings defaultInstance = (MySettings)Synchronized(new MySettings());
        public static MySettings Default => defaultInstance;

        [UserScopedSetting]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        public string URL
        {
            get
            {
                return Conversions.ToString(this["URL"]);
            }
            set
            {
                this["URL"] = value;
            }
        }

        [UserScopedSetting]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        public string USER_NAME
        {
            get
            {
                return Conversions.ToString(this["USER_NAME"]);
            }
            set
            {
                this["USER_NAME"] = value;
            }
        }

        [UserScopedSetting]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        public string PASSWORD
        {
            get
            {
                return Conversions.ToString(this["PASSWORD"]);
            }
            set
            {
                this["PASSWORD"] = value;
            }
        }

        [UserScopedSetting]
        [DebuggerNonUserCode]
        [DefaultSettingValue("")]
        public string TOKEN
        {
            get
            {
                return Conversions.ToString(this["TOKEN"]);
            }
            set
            {
                this["TOKEN"] = value;
            }
        }
    }
}
