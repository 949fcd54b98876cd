/*
 * CDtmMain is the COM-creatable main class of the device DTM. Its constructor hands the folder of
 * its own assembly to the FF prototype base, which builds the run-time context from that folder.
 * AboutDialog shows the assembly version in a message box, and the nested _CDtmMain interface
 * exposes that call to COM clients under dispatch id 1.
 */
namespace ff45dd02_1_00
{
    using System;
    using System.Windows.Forms;
    using System.Runtime.InteropServices;
    using Microsoft.VisualBasic;
    using MIDETRA.DTM.FDT.Runtime;
    using MIDETRA.DTM.DeviceDTM.Presentation;
    
    /// <summary>
    /// These GUIDs must match the ClassId, InterfaceId and EventsId constants below and the Guid on
    /// _CDtmMain.
    /// </summary>
    [ComVisible(true), Guid("FA034E59-9AA6-468c-BE24-3F9141473E0C"), ClassInterface(ClassInterfaceType.None), ProgId("ff45dd02_1_00.CDtmMain")]
    [ComClass("FA034E59-9AA6-468c-BE24-3F9141473E0C", "5D6331D3-09CE-48e2-AAFB-70D7084526F7", "48CE2EB0-F5CC-4acf-87CE-FD3E5A7FE31A")]
    public class CDtmMain : JALDETO.DtmMainPrototypes.CDtmMainPrototypeFF, CDtmMain._CDtmMain
    {
        // MS-Help://Beta/Beta/Xabe1ab1cf4d66387.htm - Guid and Prod-Id must not be changed !
        public new const string ClassId = "FA034E59-9AA6-468c-BE24-3F9141473E0C";
        public const string InterfaceId = "5D6331D3-09CE-48e2-AAFB-70D7084526F7";
        public const string EventsId = "48CE2EB0-F5CC-4acf-87CE-FD3E5A7FE31A";
        public new const string ProgIdId = "ff45dd02_1_00.CDtmMain";

        public CDtmMain()
            : base(GetInstallationPath())
        {
        }


        private static string GetInstallationPath()
        {
            // CodeBase is a file URI, and LocalPath turns it into a path. Static, because it runs
            // in the base-constructor argument before the instance exists.
            Uri programUri = new Uri(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Assembly.CodeBase);
            return System.IO.Path.GetDirectoryName(programUri.LocalPath);
        }


        public override  void AboutDialog()
        {
            string viewText = "MIDETRA DTM Version: ";  // do not translate

            // Without a run-time context, the text stops after the label.
            if (this.RTContext != null)
            {
                Version version = System.Reflection.Assembly.GetAssembly(GetType()).GetName().Version;

                if (version != null)
                {
                    viewText += string.Format("{0}.{1}.{2}.{3}", version.Major, version.Minor, version.Build, version.Revision);  // do not translate
                }
                else
                    viewText += "not yet accessible";
            }

            MessageBox.Show(viewText, "About MIDETRA DTM");

        }

        #region ICOM interface for TestClient

        [Guid("5D6331D3-09CE-48e2-AAFB-70D7084526F7"), ComVisible(true)]
        public interface _CDtmMain
        {
            [DispId(1)]
            void AboutDialog();

        }
        #endregion

    }
}
