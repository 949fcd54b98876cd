Imports System.Drawing
Imports MIDETRA.DTM.Model.DataModel
Imports LANTAVIA.Libraries.ProcessModel

''' <summary>
''' Example of the host's part for the plug-in PrFunc_ff45dd02: loads it by name through
''' CRemoteLoader, calls its checks and conversions on arguments built here and prints the
''' results, then shows its ParameterProtection and ViewMeasurement panels in a window, filled from
''' the device stand-in. With "--no-window" it stops after the printed part; with "--password" the
''' protection panel writes the service password instead of the write lock.
''' </summary>
Module Program

    ''' <summary>
    ''' No event log is given, so the loader's failures are not traced here.
    ''' </summary>
    Private m_Loader As New CRemoteLoader(Nothing)
    Private m_Assembly As System.Reflection.Assembly
    Private m_Env As CHostEnvironment

    ''' <summary>
    ''' Calls a function of GeneralUse.CFunctionCalls; a plain value is handed in as a
    ''' CValueArgument, an IFunctionArgument as it is.
    ''' </summary>
    Private Function Run(ByVal astrFunction As String, ByVal ParamArray aobjArgs() As Object) As Object
        ' One slot per argument; with no arguments the upper bound is -1, which gives an empty
        ' array.
        Dim objArgs(aobjArgs.Length - 1) As IFunctionArgument
        For i As Integer = 0 To aobjArgs.Length - 1
            objArgs(i) = TryCast(aobjArgs(i), IFunctionArgument)
            ' TryCast gives Nothing for a plain value, which is then wrapped; a CHostArgument
            ' passes through as the same object, so whatever the function writes into it stays
            ' visible to the caller.
            If objArgs(i) Is Nothing Then objArgs(i) = New CValueArgument(New CProcessValue(aobjArgs(i)))
        Next
        ' Each function of CFunctionCalls is called with two parameters: the argument array and
        ' the host environment.
        Dim objParams() As Object = {objArgs, m_Env}
        ' The name is given below the assembly's root as "GeneralUse.CFunctionCalls." plus the
        ' function; no return type is required.
        Dim objMethod As System.Reflection.MethodInfo = m_Loader.GetInvokeMethode(m_Assembly, "GeneralUse.CFunctionCalls." & astrFunction, objParams, Nothing)
        Dim objResult As Object = Nothing
        ' The Boolean result is ignored; on failure objResult stays Nothing and prints as an empty
        ' result.
        m_Loader.InvokeFunction(objMethod, objParams, objResult)
        Return objResult
    End Function

    Private Sub Print(ByVal astrCall As String, ByVal aobjResult As Object)
        Console.WriteLine("{0,-58} = {1}", astrCall, aobjResult)
    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for the window and the message boxes.
    ''' </summary>
    <STAThread()> _
    Sub Main(ByVal astrArgs() As String)
        ' Removes a trailing slash or backslash, so AppPath ends with the folder name.
        m_Env = New CHostEnvironment(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c))
        m_Assembly = m_Loader.LoadAssembly("PrFunc_ff45dd02")
        Console.WriteLine("Loaded {0}", m_Assembly.FullName)

        Console.WriteLine("-- checks and hooks")
        Print("GlobalValidate()", Run("GlobalValidate"))
        ' &H85 and &H05 differ only in bit &H80, the bit CDevice sets when the write lock is on.
        Print("PreWrite_CheckProtection(access &H85)", Run("PreWrite_CheckProtection", &H85))
        Print("PreWrite_CheckProtection(access &H05)", Run("PreWrite_CheckProtection", &H5))
        ' Each CHostArgument is (value, no communication item, default); only the second has a
        ' value (2) that differs from its default (1).
        Print("DeviceValidation(device type 2 where 1 is expected)", Run("DeviceValidation", _
              New CHostArgument("30", "", "30"), New CHostArgument("2", "", "1"), New CHostArgument("3", "", "3"), New CHostArgument("1", "", "1")))
        ' CurrentAction reports caf_SetViewFromDevice only during this call; it is reset
        ' afterwards so that later calls see caf_Nothing.
        m_Env.Action = TCurrentAction.caf_SetViewFromDevice
        Print("PostRead_AccessProtection(access &H80, view from device)", Run("PostRead_AccessProtection", &H80))
        m_Env.Action = TCurrentAction.caf_Nothing
        Dim objAccess As New CHostArgument("5")
        ' objAccess is passed as it is, so whatever the function writes into its Value is read
        ' back on the next line.
        Run("PostWrite_WriteLock", 2, objAccess)
        Print("PostWrite_WriteLock(2 = lock, access 5): access", objAccess.Value)
        Print("PostEdit_BlockMode(mode 1, target 8, permitted &H18, 32)", Run("PostEdit_BlockMode", 1, 8, &H18, 32))
        ' objItems is handed over as the ParamArray itself, so the same four CHostArgument objects
        ' at 5 to 8 reach the function and their TreeItemFlags can be read afterwards; positions 0
        ' to 4 are wrapped as plain values.
        Dim objItems() As Object = {0, 16, 0, 0, 2, New CHostArgument("0"), New CHostArgument("0"), New CHostArgument("0"), New CHostArgument("0")}
        Run("PostRead_BlockMode", objItems)
        Dim strFlags As String = ""
        For i As Integer = 5 To 8
            strFlags &= CType(objItems(i), CHostArgument).TreeItemFlags.ToString() & " "
        Next
        Print("PostRead_BlockMode(bit 16, 2 disabled): items 5..8", strFlags)
        Print("PreWrite_BlockModeDependentParameter(1, mode 64)", Run("PreWrite_BlockModeDependentParameter", 1, 64))

        Console.WriteLine("-- conversions and ranges")
        ' The conversions take (flag, value, error text) as laid out in CDateTimeConstants: flag 1
        ' turns a device value into GUI text and 0 turns GUI text into a device value; any further
        ' arguments follow these three.
        Print("ConvertUnsigned_ToHex(48879, prefix 0x, width 6)", Run("ConvertUnsigned_ToHex", 1, "48879", "error", "0x", 6))
        Print("ConvertFFDate(device 2F17 1E 0D 0F 06 18)", Run("ConvertFFDate", 1, "2F171E0D0F0618", "error"))
        Print("ConvertFFDate(GUI 15/06/24 13:30:12.055)", Run("ConvertFFDate", 0, "15/06/24 13:30:12.055", "error"))
        Print("ConvertFFDate(GUI 32/06/24 13:30:12.055)", Run("ConvertFFDate", 0, "32/06/24 13:30:12.055", "not a date"))
        Print("ConvertFFTimeOfDay(device 1500 ms, day 1)", Run("ConvertFFTimeOfDay", 1, "000005DC0001", "error"))
        Print("ConvertFFTimeOfDay(GUI 02/01/1984 00:00:01.500)", Run("ConvertFFTimeOfDay", 0, "02/01/1984 00:00:01.500", "error"))
        Print("ConvertFFTimeDifference(device 000005DC0001)", Run("ConvertFFTimeDifference", 1, "000005DC0001", "error"))
        Print("ConvertFFTimeDifference(GUI 70000#0)", Run("ConvertFFTimeDifference", 0, "70000#0", "out of range"))
        Print("ConvertFFTimeValue(GUI -1)", Run("ConvertFFTimeValue", 0, "-1", "error"))
        Print("ConvertTimeValueToTimeStamp(device 32000 = 1 s)", Run("ConvertTimeValueToTimeStamp", 1, "7D00", "error"))
        Print("GetFFDateUnit() / GetFFTimeValueUnit()", CStr(Run("GetFFDateUnit")) & " / " & CStr(Run("GetFFTimeValueUnit")))
        Print("GetRangeForDeviation(10, 4, 0)", Run("GetRangeForDeviation", 10.0, 4.0, 0))
        Print("GetRangePlusMinusPercent(10, 50, 10 %)", Run("GetRangePlusMinusPercent", 10.0, 50.0, 10.0))
        ' "--no-window" ends the program before the device items, the panels and the window are
        ' set up.
        If Array.IndexOf(astrArgs, "--no-window") >= 0 Then Return

        Console.WriteLine("-- panels")
        With m_Env.Device.Items
            ' The starting values agree with each other: unlocked (1) and no password (0) leave
            ' bits 128 and 32 of ACCESS_PROTECTION clear.
            .Add("ACCESS_PROTECTION", "0") : .Add("WRITE_LOCK", "1") : .Add("SERVICE_PASSWORD", "0")
            .Add("OUT_VALUE", "0") : .Add("OUT_STATUS", "128") : .Add("OUT_UNIT", "1349") : .Add("RANGE_LOW", "0") : .Add("RANGE_HIGH", "40")
        End With
        ' From here on, panel messages are also shown as dialogs.
        m_Env.ShowMessageBoxes = True
        ' The first argument is 1 with "--password", otherwise 0; the communication items match
        ' the device's keys, so the environment's reads and writes find them.
        Dim objProtection As IExternGUIControl = CType(Run("ParameterProtection", If(Array.IndexOf(astrArgs, "--password") >= 0, 1, 0), New CHostArgument("0", "ACCESS_PROTECTION"), "BITS_AccessProtection", _
            New CHostArgument("1", "WRITE_LOCK"), "CBOX_WriteLocking", New CHostArgument("0", "SERVICE_PASSWORD")), IExternGUIControl)
        Dim objMeasurement As IExternGUIControl = CType(Run("ViewMeasurement", "UNIT_TABLE", "CBOX_ValueStatus", New CHostArgument("0", "OUT_VALUE"), _
            New CHostArgument("0", "OUT_STATUS"), New CHostArgument("0", "RANGE_HIGH"), New CHostArgument("0", "RANGE_LOW"), New CHostArgument("0", "OUT_UNIT")), IExternGUIControl)
        ' The host tells each panel when it has handed it its arguments and when they have changed.
        objProtection.UpdateDataToExternalControl()
        objMeasurement.UpdateDataToExternalControl()
        ' On every change the host hands the arguments back to the panel, so the panel sees its
        ' own writes again.
        AddHandler objProtection.UpdateDataFromExternalControl, Sub(c As IExternGUIControl)
                                                                    Console.WriteLine("  host: the protection panel changed its arguments")
                                                                    c.UpdateDataToExternalControl()
                                                                End Sub

        ' The 1420-pixel width holds both panels side by side, the second starting at x = 680.
        Dim objForm As New Form With {.Text = "PrFunc_ff45dd02 panels", .ClientSize = New Size(1420, 470)}
        Dim objPanel1 As Control = CType(objProtection, Control)
        Dim objPanel2 As Control = CType(objMeasurement, Control)
        objPanel1.Location = New Point(0, 0)
        objPanel2.Location = New Point(680, 0)
        objForm.Controls.Add(objPanel1)
        objForm.Controls.Add(objPanel2)
        ' The panels are closed while the window closes, before the application ends.
        AddHandler objForm.FormClosing, Sub()
                                            objProtection.Close()
                                            objMeasurement.Close()
                                        End Sub
        ' The message loop also drives the environment's timer, so device transactions are
        ' answered only from here on.
        Application.Run(objForm)
    End Sub

End Module
