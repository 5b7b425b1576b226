/*
 * Exposes two read-only, application-scoped web service address settings through one shared
 * settings instance. The first read of Default hooks the application's Shutdown event. On exit,
 * the settings are then saved if the application's SaveMySettingsOnExit flag is set.
 */
using System;
using System.ComponentModel;
using System.Configuration;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Threading;
using Microsoft.VisualBasic.CompilerServices;

namespace WindowsApplication1.My
{
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0")]
    internal sealed class MySettings : global::System.Configuration.ApplicationSettingsBase
    {
        /// <summary>
        /// Set once the Shutdown handler is attached. It is read outside the lock as a fast path
        /// and checked again inside it.
        /// </summary>
        static bool addedHandler;
        /// <summary>
        /// Lock object that ensures concurrent first reads of Default attach the Shutdown handler
        /// only once.
        /// </summary>
        static object addedHandlerLockObject = RuntimeHelpers.GetObjectValue(new object());

        [global::System.Diagnostics.DebuggerNonUserCode()]
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://mda-service-host.example/mdaservice.asmx")]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        public string PjtOnline_MDAService_MDAService
        {
            get
            {
                // Reads by key through the base indexer, falling back to the attribute's default
                // when no configured value exists. The key string must match the property name
                // exactly.
                return ((string)(this["PjtOnline_MDAService_MDAService"]));
            }
        }
        
        [global::System.Diagnostics.DebuggerNonUserCode()]
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://mda-service-host.example/mdaservice.asmx")]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        public string PjtOnline_TDSCSI_MDAService
        {
            get
            {
                // Same lookup under its own key; both properties default to the same address.
                return ((string)(this["PjtOnline_TDSCSI_MDAService"]));
            }
        }
        
        
        [global::System.Diagnostics.DebuggerNonUserCode()]
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        static void AutoSaveSettings(global::System.Object sender, global::System.EventArgs e)
        {
            // Runs at shutdown and skips saving when the application's save-on-exit flag is off.
            if (global::WindowsApplication1.My.MyProject.Application.SaveMySettingsOnExit)
            {
                global::WindowsApplication1.My.MySettingsProperty.Settings.Save();
            }
        }

        public static MySettings Default
        {
            get
            {
                if (!addedHandler)
                {
                    object objectValue = RuntimeHelpers.GetObjectValue(addedHandlerLockObject);
                    ObjectFlowControl.CheckForSyncLockOnValueType(objectValue);
                    Monitor.Enter(objectValue);
                    try
                    {
                        // This second check stops a thread that waited on the lock from attaching
                        // the handler a second time.
                        if (!addedHandler)
                        {
                            MyProject.Application.Shutdown += new Microsoft.VisualBasic.ApplicationServices.ShutdownEventHandler(AutoSaveSettings);
                            addedHandler = true;
                        }
                    }
                    finally
                    {
                        Monitor.Exit(objectValue);
                    }
                }
                return defaultInstance;
            }
        }

        /// <summary>
        /// Synchronized returns a wrapper that serializes property access, because this one
        /// instance is shared across threads.
        /// </summary>
        static MySettings defaultInstance = ((MySettings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new MySettings())));

        [global::System.Diagnostics.DebuggerNonUserCode()]
        public MySettings()
        {
        }
    }
}
