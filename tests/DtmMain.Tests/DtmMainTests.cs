/*
 * Runs the DTM's main class, its GUI control and its COM registration under xUnit, with
 * CTestTracer collecting what the DTM reports to its frame so errors can be checked afterwards.
 * The facts cover the runtime context built from the assembly folder, the About message box,
 * hosting the control in a form, and registry keys that are written and then removed. Upload and
 * download of device values go through a CFFH1Channel, either the default one or one loaded from
 * an XML device file. A last fact uses a node that never answers.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using FFH1Channel;
using ff45dd02_1_00;
using MIDETRA.DTM.DeviceDTM.Business;
using MIDETRA.DTM.FDT.Runtime;
using MIDETRA.DTM.Global.Tracing;
using MIDETRA.DTM.Model.CommunicationModel;
using Microsoft.Win32;
using Xunit;

namespace DtmMain.Tests
{
    /// <summary>The frame's part: keeps what the DTM traces and logs.</summary>
    class CTestTracer : ITracer
    {
        /// <summary>
        /// Each entry reads "Severity: message", so a test can pick out errors with
        /// StartsWith("Error").
        /// </summary>
        public List<string> Messages = new List<string>();

        public void ReportMessage(string astrMessage, ITracer.RTSeverity aSeverity)
        {
            Messages.Add(aSeverity + ": " + astrMessage);
        }

        /// <summary>
        /// Exceptions are logged at Error severity with their full ToString text, so they match the
        /// same "Error" filter.
        /// </summary>
        public void ReportException(Exception ex)
        {
            ReportMessage(ex.ToString(), ITracer.RTSeverity.Error);
        }
    }

    public class DtmMainTests
    {
        // The DTM builds its context from its installation folder
        [Fact]
        public void StartBuildsTheFFContextFromTheInstallationFolder()
        {
            // The constructor alone builds RTContext; no InitNew call is made before the checks.
            CDtmMain dtm = new CDtmMain();

            // CodeBase is a URI, and LocalPath turns it into a file path. ModelDatabase.xml is
            // expected in that same folder.
            string folder = Path.GetDirectoryName(new Uri(typeof(CDtmMain).Assembly.CodeBase).LocalPath);
            Assert.Equal(Path.Combine(folder, "ModelDatabase.xml"), dtm.RTContext.ModelDatabase.FileName);
            CFFDtmDataModel dataModel = Assert.IsType<CFFDtmDataModel>(dtm.RTContext.DataModel);
            Assert.IsType<CFFProtocolFactory>(dataModel.ProtocolFactory);
        }

        // The About box names the assembly version
        [Fact]
        public void AboutShowsTheAssemblyVersion()
        {
            string text = null;
            // AboutDialog blocks in a modal message box. A WinForms timer ticks every 200 ms
            // inside the dialog's message loop and looks for the open form with a non-public
            // msgbox_text field. It reads that text, stops itself and closes the form so the call
            // returns. If no such form turns up, text stays null and the assert fails.
            Timer timer = new Timer { Interval = 200 };
            timer.Tick += delegate
            {
                foreach (Form form in Application.OpenForms)
                {
                    FieldInfo field = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    if (field == null) continue;
                    timer.Stop();
                    text = (string)field.GetValue(form);
                    form.Close();
                    break;
                }
            };
            timer.Start();
            new CDtmMain().AboutDialog();
            timer.Dispose();

            Assert.Equal("MIDETRA DTM Version: " + typeof(CDtmMain).Assembly.GetName().Version, text);
        }

        // The GUI control in a frame window
        [Fact]
        public void GuiControlShowsInTheFrameAndNamesItsAssembly()
        {
            using (Form frame = new Form())
            using (CDtmGUIControl control = new CDtmGUIControl())
            {
                frame.Controls.Add(control);
                frame.Show();
                Assert.Equal(new System.Drawing.Size(776, 640), control.Size);
                // AssemblyName must equal the assembly's full display name, not just its simple
                // name.
                Assert.Equal(typeof(CDtmGUIControl).Assembly.FullName, control.AssemblyName);
            }
        }

        // Registration writes the keys that unregistration removes
        [Fact]
        public void RegistrationWritesTheKeysThatUnregistrationRemoves()
        {
            // The class key is CLSID\{ClassId} under HKEY_CLASSES_ROOT. The ProgId key maps back
            // to it, compared as Guids so that brace or case differences in the stored text do not
            // matter. Unregistration runs in finally, so the keys are removed even when an assert
            // fails, and both trees must then be gone.
            string classKey = @"CLSID\{" + CDtmGUIControl.ClassId + "}";
            CDtmGUIControl.RegisterFunction(typeof(CDtmGUIControl));
            try
            {
                using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(classKey))
                {
                    Assert.Equal(CDtmGUIControl.ProgIdId, key.OpenSubKey("ProgId").GetValue(""));
                    Assert.Equal(2, key.OpenSubKey("Implemented Categories").SubKeyCount);
                    // the FF H1 protocol id, which the DTM's FF H1 protocol names
                    Assert.NotNull(key.OpenSubKey(@"Implemented Categories\{036D1691-387B-11D4-86E1-00E0987270B9}"));
                }
                using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(CDtmGUIControl.ProgIdId + @"\CLSID"))
                    Assert.Equal(Guid.Parse(CDtmGUIControl.ClassId), Guid.Parse((string)key.GetValue("")));
            }
            finally
            {
                CDtmGUIControl.UnregisterFunction(typeof(CDtmGUIControl));
            }
            Assert.Null(Registry.ClassesRoot.OpenSubKey(classKey));
            Assert.Null(Registry.ClassesRoot.OpenSubKey(CDtmGUIControl.ProgIdId));
        }

        // A new instance reads and writes the device behind the channel
        [Fact]
        public void StartReadsAndWritesTheDeviceObjects()
        {
            // The tracer is set before InitNew, so what the DTM reports from initialisation on is
            // captured. Node 20 is one the default channel answers.
            CTestTracer tracer = new CTestTracer();
            CDtmMain dtm = new CDtmMain();
            dtm.FrameTracer = tracer;
            dtm.InitNew(20, 0, "", "");
            dtm.SetCommunication(new CFFH1Channel());

            Assert.True(dtm.Upload());
            // PRIMARY_VALUE reads 100. SETUP carries a float at index 0 and a DateTime at index 3,
            // and its status holds two zero response codes.
            CCommand setup = dtm.Commands.Find(c => c.Desc.Name == "SETUP");
            Assert.Equal(100f, dtm.Commands.Find(c => c.Desc.Name == "PRIMARY_VALUE").get_Value(0));
            Assert.Equal(new object[] { 2.5f, new DateTime(2024, 3, 15, 10, 30, 45, 500) }, new object[] { setup.get_Value(0), setup.get_Value(3) });
            Assert.Equal(new byte[] { 0, 0 }, setup.Status.RespCodes);

            // After the download, both values are cleared to null, so only a fresh upload from the
            // device can refill them with what was written.
            setup.set_Value(0, 7.25f);
            setup.set_Value(3, new DateTime(2030, 5, 20, 11, 22, 33));
            Assert.True(dtm.Download(setup));
            setup.set_Value(0, null);
            setup.set_Value(3, null);
            Assert.True(dtm.Upload());
            Assert.Equal(new object[] { 7.25f, new DateTime(2030, 5, 20, 11, 22, 33) }, new object[] { setup.get_Value(0), setup.get_Value(3) });
            Assert.DoesNotContain(tracer.Messages, m => m.StartsWith("Error"));

            // a stored instance loaded from its property bag; the device lacks index 1002 and refuses its write
            string file = Path.GetTempFileName();
            // The file describes node 20 with a single object at index 1000. Load takes the node
            // id from the property bag key "_MAIN.NODEID" rather than from InitNew.
            File.WriteAllText(file, "<Device nodeAddress=\"20\" pdTag=\"FT-4711\" deviceId=\"D1\"><Object index=\"1000\" bytes=\"42C8000080\"/></Device>");
            dtm = new CDtmMain();
            dtm.Load(new CRTPropertyBag { { "_MAIN.NODEID", 20 } });
            dtm.SetCommunication(new CFFH1Channel(file));

            // The upload as a whole fails, yet the first command still holds 100 read from object
            // 1000.
            Assert.False(dtm.Upload());
            Assert.Equal(100f, dtm.Commands[0].get_Value(0));
            CCommand text = dtm.Commands.Find(c => c.Desc.Name == "TAG_DESC");
            text.set_Value(0, "X");
            // The refused write leaves response codes 6 and 7 in the command's status.
            Assert.False(dtm.Download(text));
            Assert.Equal(new byte[] { 6, 7 }, text.Status.RespCodes);
            File.Delete(file);
        }

        // a node the channel does not answer: no session, the communication error is logged to the frame
        [Fact]
        public void UnansweredNodeLogsTheCommunicationError()
        {
            // Node 33 gets no answer on the default channel. Upload returns false, an Error entry
            // beginning "Communication error NoResponse" is logged, and every command keeps a null
            // status and a null first value.
            CTestTracer tracer = new CTestTracer();
            CDtmMain dtm = new CDtmMain();
            dtm.FrameTracer = tracer;
            dtm.InitNew(33, 0, "", "");
            dtm.SetCommunication(new CFFH1Channel());

            Assert.False(dtm.Upload());
            Assert.Contains(tracer.Messages, m => m.StartsWith("Error: Communication error NoResponse"));
            Assert.True(dtm.Commands.TrueForAll(c => c.Status == null && c.get_Value(0) == null));
        }
    }
}
