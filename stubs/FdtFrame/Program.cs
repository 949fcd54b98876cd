// Stand-in for the FDT frame application: the host program that creates a DTM by its ProgId,
// hands it its system tag, initialises it as a new device instance or loads it as a stored one
// (a property bag built from the arguments), hands it the FF H1 communication channel, has it
// read and write the device, shows its About box and its GUI control in the main window, and
// registers or unregisters the DTM's classes. There is no COM here: a ProgId is looked up in the
// assembly that its first part names.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using JALDETO.DtmMainPrototypes;
using FFH1Channel;
using MIDETRA.DTM.FDT.Runtime;
using MIDETRA.DTM.Global.Tracing;
using MIDETRA.DTM.Model.CommunicationModel;
using Microsoft.Win32;

namespace FdtFrame
{
    static class Program
    {
        const string DtmProgId = "ff45dd02_1_00.CDtmMain";
        const string GuiProgId = "ff45dd02_1_00.CDtmGUIControl";

        /// <summary>
        /// FdtFrame [--register | --unregister] [--node n] [--selector n] [--pdtag t] [--vfdtag t]
        ///          [--systemtag t] [--load [--udbinfo xml]] [--device file] [--write item=value]
        ///          [--close-after seconds]
        /// </summary>
        [STAThread]
        static int Main(string[] args)
        {
            string node = "20", selector = "0", pdTag = "", vfdTag = "", device = null, write = null, closeAfter = null;
            string systemTag = Guid.NewGuid().ToString(), udbInfo = null;
            bool register = false, unregister = false, load = false;
            for (int i = 0; i < args.Length; i++)
            {
                string value = i + 1 < args.Length ? args[i + 1] : null;
                switch (args[i])
                {
                    case "--register": register = true; continue;
                    case "--unregister": unregister = true; continue;
                    case "--load": load = true; continue;
                    case "--systemtag": systemTag = value; break;
                    case "--udbinfo": udbInfo = value; break;
                    case "--node": node = value; break;
                    case "--selector": selector = value; break;
                    case "--pdtag": pdTag = value; break;
                    case "--vfdtag": vfdTag = value; break;
                    case "--device": device = value; break;
                    case "--write": write = value; break;
                    case "--close-after": closeAfter = value; break;
                    default: Console.Error.WriteLine("unknown argument " + args[i]); return 2;
                }
                i++;
            }

            if (register || unregister)
                return Registration(register);

            CDtmMainPrototypeFF dtm = (CDtmMainPrototypeFF)CreateByProgId(DtmProgId);
            dtm.FrameTracer = new CFrameTracer();
            ShowAbout(dtm, closeAfter);

            dtm.RTContext.SystemTag = systemTag;
            if (load)
            {
                // the stored instance, by the parameter names of the DTM's data model
                CRTPropertyBag bag = new CRTPropertyBag();
                bag["_MAIN.NODENAME"] = pdTag;
                bag["_MAIN.NODEID"] = int.Parse(node);
                bag["_MAIN.SELECTOR"] = int.Parse(selector);
                bag["_MAIN.VFDTAG"] = vfdTag;
                if (udbInfo != null) bag["_MAIN.UDB_INFO"] = udbInfo;
                dtm.Load(bag);
            }
            else
                dtm.InitNew(int.Parse(node), int.Parse(selector), pdTag, vfdTag);
            dtm.SetCommunication(device != null ? new CFFH1Channel(device) : new CFFH1Channel());
            bool ok = dtm.Upload();
            PrintValues(dtm.Commands, "read");
            if (!ok) Console.WriteLine("read failed");
            if (write != null)
                Write(dtm, write);

            Form frame = new Form();
            Control gui = (Control)CreateByProgId(GuiProgId);
            string assemblyName = (string)gui.GetType().GetProperty("AssemblyName").GetValue(gui, null);
            Console.WriteLine("GUI control of " + assemblyName);
            frame.Text = "FDT frame stand-in - " + assemblyName;
            // the control keeps its own size (776 x 640); a status line below it names its assembly
            StatusStrip status = new StatusStrip();
            status.Items.Add(assemblyName);
            ((UserControl)gui).BorderStyle = BorderStyle.FixedSingle;
            frame.ClientSize = new Size(gui.Width, gui.Height + status.Height);
            gui.Dock = DockStyle.Top;
            frame.Controls.Add(status);
            frame.Controls.Add(gui);
            if (closeAfter != null)
            {
                Timer close = new Timer { Interval = (int)(double.Parse(closeAfter, CultureInfo.InvariantCulture) * 1000) };
                close.Tick += delegate { frame.Close(); };
                close.Start();
            }
            Application.Run(frame);
            return ok ? 0 : 1;
        }

        /// <summary>
        /// Writes item=value to the device object that holds the item, and reads it back; an unknown
        /// item, or a value that does not fit its item's type, is reported and nothing written.
        /// </summary>
        static void Write(CDtmMainPrototypeFF aDtm, string astrItemValue)
        {
            string[] nameValue = astrItemValue.Split(new char[] { '=' }, 2);
            CCommand command = aDtm.Commands.Find(c => c.Desc.Items.Exists(item => item.strName == nameValue[0]));
            if (command == null || nameValue.Length < 2)
            {
                Console.WriteLine("write {0}: unknown item, nothing written", nameValue[0]);
                return;
            }
            int index = command.Desc.Items.FindIndex(item => item.strName == nameValue[0]);
            try
            {
                command.set_Value(index, Convert.ChangeType(nameValue[1], ItemTypes[(int)command.Desc.Items[index].eType], CultureInfo.InvariantCulture));
            }
            catch (Exception ex) when (ex is FormatException || ex is OverflowException || ex is InvalidCastException)
            {
                Console.WriteLine("write {0} = {1}: the value does not fit its item ({2}), nothing written", nameValue[0], nameValue[1], command.Desc.Items[index].eType);
                return;
            }
            Console.WriteLine("write {0} = {1}: {2}", nameValue[0], nameValue[1], aDtm.Download(command) ? "done" : "failed");
            PrintValues(new CCommand[] { command }, "write");
            command.set_Value(index, null);
            aDtm.Upload();
            PrintValues(new CCommand[] { command }, "read back");
        }

        /// <summary>The type of an item's value, by its CCommandDataType.eDataType.</summary>
        static readonly Type[] ItemTypes = { typeof(bool), typeof(sbyte), typeof(short), typeof(int), typeof(byte), typeof(ushort),
                                             typeof(uint), typeof(float), typeof(double), typeof(string), typeof(byte[]), typeof(DateTime) };

        /// <summary>Prints each item of each command with its value, or the command's error status.</summary>
        static void PrintValues(IEnumerable<CCommand> aCommands, string astrWhat)
        {
            foreach (CCommand command in aCommands)
            {
                CCommandStatus status = command.Status;
                string result = status == null ? "no status" : status.CommunicationError != 0
                    ? "communication error " + status.CommunicationError + " " + status.CommunicationErrorText
                    : "response codes " + BitConverter.ToString(status.RespCodes) + " " + status.AdditionalDescription;
                Console.WriteLine("{0} {1} (index {2}): {3}", astrWhat, command.Desc.Name, command.Address, result);
                if (status == null) continue;
                for (int i = 0; i < command.Desc.Items.Count; i++)
                {
                    object value = command.get_Value(i);
                    Console.WriteLine("  {0} = {1}", command.Desc.Items[i].strName,
                                      value is byte[] ? BitConverter.ToString((byte[])value) : Convert.ToString(value, CultureInfo.InvariantCulture));
                }
            }
        }

        /// <summary>Creates the public class whose ProgId attribute is astrProgId.</summary>
        static object CreateByProgId(string astrProgId)
        {
            Assembly assembly = Assembly.Load(astrProgId.Substring(0, astrProgId.LastIndexOf('.')));
            foreach (Type type in assembly.GetExportedTypes())
                if (Marshal.GenerateProgIdForType(type) == astrProgId)
                    return Activator.CreateInstance(type);
            throw new TypeLoadException("no class with ProgId " + astrProgId);
        }

        /// <summary>
        /// What a COM registration does with the DTM's assembly: each public class's registration
        /// function (a static method marked ComRegisterFunction or ComUnregisterFunction, in the
        /// class or a base) is called with the class; the keys found afterwards are printed.
        /// </summary>
        static int Registration(bool abRegister)
        {
            Assembly assembly = Assembly.Load(DtmProgId.Substring(0, DtmProgId.LastIndexOf('.')));
            Type attribute = abRegister ? typeof(ComRegisterFunctionAttribute) : typeof(ComUnregisterFunctionAttribute);
            foreach (Type type in assembly.GetExportedTypes())
            {
                for (Type t = type; t != null; t = t.BaseType)
                {
                    MethodInfo method = Array.Find(t.GetMethods(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.DeclaredOnly),
                                                   m => m.IsDefined(attribute, false));
                    if (method == null) continue;
                    method.Invoke(null, new object[] { type });
                    string classKey = @"CLSID\" + type.GUID.ToString("B").ToUpperInvariant();
                    Console.WriteLine("{0} {1}: HKCR\\{2} {3}", abRegister ? "registered" : "unregistered",
                                      Marshal.GenerateProgIdForType(type), classKey, Registry.ClassesRoot.OpenSubKey(classKey) != null ? "present" : "absent");
                    using (RegistryKey categories = Registry.ClassesRoot.OpenSubKey(classKey + @"\Implemented Categories"))
                        if (categories != null)
                            foreach (string category in categories.GetSubKeyNames())
                                Console.WriteLine("  implemented category " + category);
                    break;
                }
            }
            return 0;
        }

        /// <summary>Calls the DTM's About box; prints its text and, for unattended runs, closes it.</summary>
        static void ShowAbout(CDtmMainPrototypeFF aDtm, string astrCloseAfter)
        {
            Timer timer = new Timer { Interval = astrCloseAfter != null ? 1000 : 300 };
            timer.Tick += delegate
            {
                foreach (Form form in Application.OpenForms)
                {
                    // Mono's message box keeps its text in this field
                    FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    if (text == null) continue;
                    timer.Stop();
                    Console.WriteLine("About box \"{0}\": {1}", form.Text, text.GetValue(form));
                    if (astrCloseAfter != null) form.Close();
                    break;
                }
            };
            timer.Start();
            aDtm.AboutDialog();
            timer.Dispose();
        }
    }

    /// <summary>The frame's receiver of the DTM's errors and traces: prints them.</summary>
    class CFrameTracer : ITracer
    {
        public void ReportMessage(string astrMessage, ITracer.RTSeverity aSeverity)
        {
            Console.WriteLine("DTM {0}: {1}", aSeverity, astrMessage);
        }

        public void ReportException(Exception ex)
        {
            Console.WriteLine("DTM exception: " + ex);
        }
    }
}
