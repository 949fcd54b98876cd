/*
 * Defines a COM-exposed Windows Forms control that derives from CDtmActiveXInterface and gives a
 * test client one late-bound property, the full name of the assembly holding this code. The
 * constructor builds a designer component container, and Dispose releases it. When the type is
 * registered or unregistered with COM, two static hooks add or remove its FDT registration under
 * the FF H1 protocol id.
 */
using MIDETRA.DTM.DeviceDTM.Business;
using MIDETRA.DTM.DeviceDTM.Presentation;
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using MIDETRA.DTM.FDT.Runtime;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;


namespace ff45dd02_1_00
{
    using System;
    using System.Windows.Forms;
    using MIDETRA.DTM.DeviceDTM.Presentation;

    using MIDETRA.DTM.FDT.Runtime;
    using MIDETRA.DTM.DeviceDTM.Business;

    /// <summary>
    /// The GUIDs and ProgId in these attributes repeat the constants below, so a change to one must
    /// be made to the other to keep one COM identity.
    /// </summary>
    [ComVisible(true), Guid("5999A3BB-0ADD-442f-AE6E-B9FDFE93C7D0"), ClassInterface(ClassInterfaceType.None)]
    [ComClass("5999A3BB-0ADD-442f-AE6E-B9FDFE93C7D0", "6AAD7D3A-7177-4973-9495-C8036F022E56", "2A09EAEE-45BC-4808-A7EF-7CEC8403CEC5")]
    [ProgId("ff45dd02_1_00.CDtmGUIControl")]
    public class CDtmGUIControl : CDtmActiveXInterface, CDtmGUIControl._CDtmGUIControl
    {
        public new const string ClassId = "5999A3BB-0ADD-442f-AE6E-B9FDFE93C7D0";
        public const string InterfaceId = "6AAD7D3A-7177-4973-9495-C8036F022E56";
        public const string EventsId = "2A09EAEE-45BC-4808-A7EF-7CEC8403CEC5";
        public new const string ProgIdId = "ff45dd02_1_00.CDtmGUIControl";


        private System.ComponentModel.IContainer components;

        public CDtmGUIControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The container is disposed only on an explicit Dispose call, not from finalization,
        /// before the base releases its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) { components.Dispose(); }
            base.Dispose(disposing);
        }


        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.Name = "CDtmGUIControl";
            this.Size = new System.Drawing.Size(776, 640);
        }


        #region ICOM interface for TestClient

        /// <summary>
        /// DispId 1 fixes the dispatch id that late-bound clients call, so renumbering it breaks
        /// existing callers.
        /// </summary>
        [Guid("6AAD7D3A-7177-4973-9495-C8036F022E56"), ComVisible(true)]
        public interface _CDtmGUIControl
        {
            [DispId(1)]
            string AssemblyName { [DispId(1)] get; }

        };

        public string AssemblyName
        {
            get
            {
                // Gives the full display name (name, version, culture, public key token) of the
                // assembly that contains this class, not of the host process.
                return System.Reflection.Assembly.GetExecutingAssembly().ToString();
            }
        }

        #endregion

        #region Register / Unregister Action

        // Register it for FDT
        /// <summary>FDT1.2 registration function!</summary>
        /// <param name="t"></param>
        [ComRegisterFunction()]
        public static new void RegisterFunction(Type t)
        {
            // Runs during COM registration, which adds the FDT registration for this type under
            // the FF H1 protocol id.
            CRTRegisterServices.Register(t, CRTRegisterServices.RTCommProtocolId.CPId_FF_H1);
        }

        /// <summary>FDT1.2 unregistration function!</summary>
        /// <param name="t"></param>
        [ComUnregisterFunction()]
        public static new void UnregisterFunction(Type t)
        {
            // Unregister it for FDT
            CRTRegisterServices.Unregister(t);
        }

        #endregion
    }
}
