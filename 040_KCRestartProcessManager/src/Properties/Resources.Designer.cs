namespace KCRestartProcessManager.Properties {
    
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal Resources() {
        }
        
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("KCRestartProcessManager.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }
        
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        internal static string IDS_ClosedWindow {
            get {
                return ResourceManager.GetString("IDS_ClosedWindow", resourceCulture);
            }
        }

        internal static string IDS_CloseWindowFailed {
            get {
                return ResourceManager.GetString("IDS_CloseWindowFailed", resourceCulture);
            }
        }

        internal static string IDS_Exception {
            get {
                return ResourceManager.GetString("IDS_Exception", resourceCulture);
            }
        }

        internal static string IDS_InUse {
            get {
                return ResourceManager.GetString("IDS_InUse", resourceCulture);
            }
        }

        internal static string IDS_RestartedService {
            get {
                return ResourceManager.GetString("IDS_RestartedService", resourceCulture);
            }
        }

        internal static string IDS_RestoredStartType {
            get {
                return ResourceManager.GetString("IDS_RestoredStartType", resourceCulture);
            }
        }

        internal static string IDS_RollbackStarting {
            get {
                return ResourceManager.GetString("IDS_RollbackStarting", resourceCulture);
            }
        }

        internal static string IDS_ServiceStartTimeout {
            get {
                return ResourceManager.GetString("IDS_ServiceStartTimeout", resourceCulture);
            }
        }

        internal static string IDS_ServiceStopTimeout {
            get {
                return ResourceManager.GetString("IDS_ServiceStopTimeout", resourceCulture);
            }
        }

        internal static string IDS_StartTypeToManual {
            get {
                return ResourceManager.GetString("IDS_StartTypeToManual", resourceCulture);
            }
        }

        internal static string IDS_StopServiceFailed {
            get {
                return ResourceManager.GetString("IDS_StopServiceFailed", resourceCulture);
            }
        }

        internal static string IDS_StoppedService {
            get {
                return ResourceManager.GetString("IDS_StoppedService", resourceCulture);
            }
        }

        internal static string IDS_WorkCompleted {
            get {
                return ResourceManager.GetString("IDS_WorkCompleted", resourceCulture);
            }
        }
    }
}
