namespace Galtarix.AscentCapture.BatchNotification.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://203.0.113.10:80/KFS/axis2/services/NotificationService")]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public string BatchNotification_NotificationService_NotificationService {
            get {
                return ((string)(this["BatchNotification_NotificationService_NotificationService"]));
            }
        }
    }
}
namespace Galtarix.AscentCapture.BatchNotification.Properties {
    internal sealed partial class Settings {
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
    }
}
