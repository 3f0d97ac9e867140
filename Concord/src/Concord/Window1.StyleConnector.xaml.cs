/*
 * Connects a Border created from a style to the window's field-reset handler. It also declares two
 * helper types: a tag that matches radio buttons to a label by group name, and a structure laid
 * out for marshalling OS version data to native code.
 */
namespace Concord {
    using CALLEVAN.Licensing.LicenceClient._Private.Models;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Net;
    using System.Runtime.InteropServices;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    
    /// <summary>
    /// Interaction logic for Window1.xaml
    /// </summary>
    public sealed partial class Window1 : Window, System.Windows.Markup.IStyleConnector {
        
        [EditorBrowsable(EditorBrowsableState.Never)]
        [DebuggerNonUserCode()]
        void System.Windows.Markup.IStyleConnector.Connect(int connectionId, object target) {
            // Only connection id 140 is handled, and the cast assumes its target is a Border. Any
            // other id is ignored.
            switch (connectionId)
            {
            case 140:
                ((System.Windows.Controls.Border)(target)).MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.ResetFieldsFromSelection);
                return;
            }
        }

        private sealed class BorderTag
        {

            public string Label;

            /// <summary>
            /// Returns true when the radio button's group name equals Label, using ordinal,
            /// case-sensitive string equality.
            /// </summary>
            public bool MatchesGroup(System.Windows.Controls.RadioButton radio)
            {
                return radio.GroupName == this.Label;
            }
        }

        // Helper for OS Version info from http://msdn2.microsoft.com/en-us/library/ms724858.aspx

        public struct OSVERSIONINFO
        {
            public int dwOSVersionInfoSize;
            public int dwMajorVersion;
            public int dwMinorVersion;
            public int dwBuildNumber;
            public int dwPlatformId;

            /// <summary>
            /// Marshalled inline as a fixed 128-character buffer, so longer strings are cut off to
            /// fit.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string szCSDVersion;
        } 
    }
}
