' Static callbacks that all take the same argument array and environment. Boolean hooks either
' allow or refuse a write, check that a device's identity matches, or adjust tree flags and show
' localized messages. String functions convert date and time values between device text and GUI
' text, return unit strings, or build "min..max" range strings. Two functions return GUI control
' objects. Bit 128 of a status argument drives the protection logic: PreWrite_CheckProtection
' refuses the write, PostRead_AccessProtection shows a warning, and PostWrite_WriteLock sets or
' clears the bit. PostEdit_BlockMode keeps static flags across calls and, in mode 0, passes its
' own arguments on to PostRead_BlockMode.
Option Strict On
Option Explicit On

Imports MIDETRA.DTM.PrivateFunctions
Imports System.Windows.Forms

Namespace GeneralUse
Public Class CFunctionCalls
    ''' <summary>
    ''' Accepts every call without reading its arguments.
    ''' </summary>
    Public Shared Function GlobalValidate(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        Return True
    End Function

    Public Shared Function PreWrite_CheckProtection(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean

        ' Only bit 128 (&H80) decides the result: 133 And 128 = 128, so 133 refuses the write,
        ' while 5 And 128 = 0, so 5 allows it.
        If (a_args(0).IntValue And 128) <> 0 Then
            Return False
        Else
            Return True
        End If

    End Function


    'ValidationFunction
    Public Shared Function DeviceValidation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean

        Dim sMessage As String
        sMessage = ""
        ' A new translator is built on each call, loads the "PrFunc_ff45dd02" dictionary and is
        ' translated into the environment language before any GetEntry lookup.
        Dim clsTranslator As JALDETO.GUI.CJaldetoPrivateGUITranslator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
        clsTranslator.AddDictionaryFile("PrFunc_ff45dd02")
        clsTranslator.RunTranslation(a_env.Language)
        ' Arguments 0 to 3 are checked in order, each comparing its DefaultValue (parsed as an
        ' Integer) with its current IntValue. The first mismatch picks the message, so at most one
        ' difference is reported even if several arguments differ.
        If Integer.Parse(a_args(0).DefaultValue) <> a_args(0).IntValue Then
            sMessage = clsTranslator.GetEntry("msg_DifferentManufacturer")
        ElseIf Integer.Parse(a_args(1).DefaultValue) <> a_args(1).IntValue Then
            sMessage = clsTranslator.GetEntry("msg_DifferentInstrument")
        ElseIf Integer.Parse(a_args(2).DefaultValue) <> a_args(2).IntValue Then
            sMessage = clsTranslator.GetEntry("msg_DifferentDeviceRevision")
        ElseIf Integer.Parse(a_args(3).DefaultValue) <> a_args(3).IntValue Then
            sMessage = clsTranslator.GetEntry("msg_DifferentDDRevision")
        End If

        ' An empty message means all four arguments matched their defaults.
        If sMessage <> "" Then
            a_env.ShowMessage(sMessage, clsTranslator.GetEntry("cap_Validation"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        Else
            Return True
        End If

    End Function

    Public Shared Function PostRead_AccessProtection(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean

        ' The warning appears only while the view is being set from the device, and the function
        ' returns True in every case, so it never blocks the read.
        If a_env.CurrentAction = TCurrentAction.caf_SetViewFromDevice Then
            If (a_args(0).IntValue And 128) <> 0 Then
                CUtils.FrameMessage(a_env, "$msg_WritingIsImpossible", "$cap_ParameterProtection", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End If
        End If

        Return True

    End Function

    Public Shared Function PostWrite_WriteLock(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean

        ' Argument 0 selects the action: 1 clears bit 128 of argument 1 and 2 sets it, while any
        ' other value leaves argument 1 unchanged. For example, unlocking 131 (&H83) gives 3, and
        ' locking 3 gives 131.
        If a_args(0).IntValue = 1 Then
            'handles unlock
            a_args(1).IntValue = (a_args(1).IntValue And (Not 128))

        ElseIf a_args(0).IntValue = 2 Then
            'handles lock
            a_args(1).IntValue = (a_args(1).IntValue Or 128)
        End If

        Return True


    End Function

    ''' <summary>
    ''' Layout: 0 is the switch, 1 is the numeric text, 2 is the fallback text, 3 is a prefix and 4
    ''' is passed to GetHexFromLong. The fallback is returned when the switch is 0 or when parsing
    ''' or conversion throws, for example on non-numeric text or text too large for a Long.
    ''' </summary>
    Public Shared Function ConvertUnsigned_ToHex(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        If a_args(0).IntValue <> 0 Then
            Try
                Return a_args(3).Value & CUtils.GetHexFromLong(Long.Parse(a_args(1).Value), a_args(4).IntValue, True)
            Catch ex As Exception
                Return a_args(2).Value
            End Try
        Else
            Return a_args(2).Value
        End If
    End Function

    'EndValidationFunction
    Public Shared Function PostEdit_BlockMode(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        Dim nExecutionMode As Integer = a_args(0).IntValue
        Dim nTargetModeBitMask As Integer = a_args(1).IntValue
        Dim nDisplayValues As Integer = a_args(2).IntValue
        Dim nInitialBitMask As Integer = a_args(3).IntValue
        Dim sMessage As String

        sMessage = ""

        ' Static locals are shared by every call in the process. Each inconsistency message is
        ' shown once and is not repeated until a later call finds that condition consistent again
        ' and resets its flag.
        Static s_bIssued1 As Boolean = False
        Static s_bIssued2 As Boolean = False

        Dim clsTranslator As JALDETO.GUI.CJaldetoPrivateGUITranslator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
        clsTranslator.AddDictionaryFile("PrFunc_ff45dd02")
        clsTranslator.RunTranslation(a_env.Language)

        ' Mode 0 checks only the target mask, mode 2 checks only the initial mask, and mode 1
        ' checks both. A mask is consistent when all of its bits are present in the display value:
        ' with display &H18, mask &H08 passes, but mask &H20 gives 0 and fails.
        If (nExecutionMode = 0) Or (nExecutionMode = 1) Then
            If (nDisplayValues And nTargetModeBitMask) <> nTargetModeBitMask Then
                If Not s_bIssued1 Then
                    sMessage = clsTranslator.GetEntry("msg_TargetMode_IsInconsistent") & vbNewLine
                    s_bIssued1 = True
                End If
            Else
                s_bIssued1 = False
            End If
        End If

        If (nExecutionMode = 2) Or (nExecutionMode = 1) Then
            If ((nDisplayValues And nInitialBitMask) <> nInitialBitMask) Then
                If Not s_bIssued2 Then
                    sMessage &= clsTranslator.GetEntry("msg_NormalMode_IsInconsistent") & vbNewLine
                    s_bIssued2 = True
                End If
            Else
                s_bIssued2 = False
            End If
        End If

        ' Both messages can be joined into one box, each on its own line, with the request to
        ' correct them added at the end.
        If sMessage <> "" Then
            sMessage = sMessage & clsTranslator.GetEntry("msg_PleaseCorrect")
            a_env.ShowMessage(sMessage, clsTranslator.GetEntry("cap_ParametersInconsistent"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End If

        ' In mode 0 the same arguments go on to PostRead_BlockMode, which reads them as 0 = mode,
        ' 1 = flag mask, 4 = count and 5 onward = items, so both functions depend on this layout.
        If nExecutionMode = 0 Then
            PostRead_BlockMode(a_args, a_env)
        End If

        Return True
    End Function

    Public Shared Function PostRead_BlockMode(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        Dim i As Integer

        'Hiding of array-parameters is done here
        If (a_args(0).IntValue = 0) Then
            Dim nEndIndexDisabled As Integer
            ' Items from index 5 onward are split at nEndIndexDisabled. With bit 128 set, every
            ' item is disabled. Otherwise, with bit 16 set, the first a_args(4).IntValue items are
            ' disabled. With neither bit set, none are disabled.
            If (a_args(1).IntValue And 128) <> 0 Then
                nEndIndexDisabled = a_args.Length
            ElseIf (a_args(1).IntValue And 16) <> 0 Then
                nEndIndexDisabled = 5 + a_args(4).IntValue
            Else
                nEndIndexDisabled = 5
            End If

            ' Each item first loses the flag it is about to swap out, so it ends up with exactly
            ' one of Disabled or ReadOnly from these loops. For example, with length 10, mask 16
            ' and count 3, indices 5 to 7 become disabled and indices 8 and 9 become read-only.
            For i = 5 To nEndIndexDisabled - 1
                a_args(i).TreeItemFlags = (a_args(i).TreeItemFlags) And (Not TTreeItemFlags.tif_ReadOnly)
                a_args(i).TreeItemFlags = (a_args(i).TreeItemFlags) Or TTreeItemFlags.tif_Disabled
            Next

            ' When bit 128 is set, nEndIndexDisabled equals the length, so this loop does nothing.
            For i = nEndIndexDisabled To a_args.Length - 1

                a_args(i).TreeItemFlags = (a_args(i).TreeItemFlags) And (Not TTreeItemFlags.tif_Disabled)
                a_args(i).TreeItemFlags = (a_args(i).TreeItemFlags) Or TTreeItemFlags.tif_ReadOnly

            Next
        End If
        Return True

    End Function

    Public Shared Function PreWrite_BlockModeDependentParameter(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        ' Bit 128 of argument 1 always allows the write. Otherwise bit 64 allows it only when
        ' argument 0 is 0 or less, and with neither bit set the write is refused. For example,
        ' mask 64 with argument 0 = 2 gives False.
        If (a_args(1).IntValue And 128) <> 0 Then
            Return True

        ElseIf (a_args(1).IntValue And 64) <> 0 Then
            If a_args(0).IntValue > 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If


    End Function

    Public Shared Function GetFFDateUnit(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        Return CUtils.GetFFDateFormat()
    End Function

    Public Shared Function GetFFTimeOfDayUnit(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        Return CUtils.GetFFTimeOfDayFormat()
    End Function

    ''' <summary>
    ''' These two unit functions return fixed strings and ignore their arguments.
    ''' </summary>
    Public Shared Function GetFFTimeDifferenceUnit(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        Return "days#ms"
    End Function

    Public Shared Function GetFFTimeValueUnit(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        Return "1/32 ms"
    End Function


    ''' <summary>
    ''' A nonzero click argument means device-to-GUI conversion, and a zero means GUI-to-device
    ''' conversion. When the GUI-to-device result is empty, or the conversion throws, the error text
    ''' argument is returned instead.
    ''' </summary>
    Public Shared Function ConvertFFDate(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        Dim sValue As String
        If a_args(CDateTimeConstants.nClickIndex).IntValue <> 0 Then

            Try
                sValue = CUtils.GetGUI_DateTime(a_args(CDateTimeConstants.nDimValueIndex).Value)
                Return sValue
            Catch ex As Exception
                ' A DateTime initialized to Nothing holds its default value, 1 January of year 1.
                ' AddYears then moves it forward by the configured zero-level count, and the
                ' result is formatted in the device date format.
                Dim dtZeroLevel As DateTime = Nothing
                dtZeroLevel = dtZeroLevel.AddYears(CFF.RECEPTION_DATE_ZEROLEVEL)
                Return dtZeroLevel.ToString(CUtils.GetFFDateFormat())
            End Try
        Else
            Try
                sValue = CUtils.GetFF_Date(a_args(CDateTimeConstants.nGUIValueIndex).Value)
                If sValue = "" Then
                    Return a_args(CDateTimeConstants.nErrorOccuredTextIndex).Value
                End If
                Return sValue
            Catch ex As Exception
                Return a_args(CDateTimeConstants.nErrorOccuredTextIndex).Value
            End Try
        End If

    End Function

    ''' <summary>
    ''' Works the same way as ConvertFFDate but uses the time-of-day helpers and the time-of-day
    ''' zero level.
    ''' </summary>
    Public Shared Function ConvertFFTimeOfDay(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        Dim sValue As String
        If a_args(CDateTimeConstants.nClickIndex).IntValue <> 0 Then

            Try
                sValue = CUtils.GetGUI_TimeOfDay(a_args(CDateTimeConstants.nDimValueIndex).Value)
                Return sValue
            Catch ex As Exception
                Dim dtZeroLevel As DateTime = Nothing
                dtZeroLevel = dtZeroLevel.AddYears(CFF.TIME_OF_DAY_ZEROLEVEL)
                Return dtZeroLevel.ToString(CUtils.GetFFTimeOfDayFormat())
            End Try
        Else
            Try
                sValue = CUtils.GetFF_TimeOfDay(a_args(CDateTimeConstants.nGUIValueIndex).Value)
                If sValue = "" Then
                    Return a_args(CDateTimeConstants.nErrorOccuredTextIndex).Value
                End If
                Return sValue
            Catch ex As Exception
                Return a_args(CDateTimeConstants.nErrorOccuredTextIndex).Value
            End Try
        End If
    End Function

    ''' <summary>
    ''' Uses fixed positions: 0 is the direction switch, 1 is the value and 2 is the error text. On
    ''' failure the device-to-GUI direction returns a fixed fallback string.
    ''' </summary>
    Public Shared Function ConvertFFTimeDifference(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        Dim sValue As String
        If a_args(0).IntValue <> 0 Then

            Try
                sValue = CUtils.GetGUI_TimeDifference(a_args(1).Value)
                Return sValue
            Catch ex As Exception
                Return "0000#00000000"
            End Try
        Else
            Try
                sValue = CUtils.GetFF_TimeDifference(a_args(1).Value)
                If sValue = "" Then
                    Return a_args(2).Value
                End If
                Return sValue
            Catch ex As Exception
                Return a_args(2).Value
            End Try
        End If
    End Function

    ''' <summary>
    ''' Same layout and flow as ConvertFFTimeDifference, with "0" as the fallback when device-to-GUI
    ''' conversion fails.
    ''' </summary>
    Public Shared Function ConvertFFTimeValue(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        Dim sValue As String
        If a_args(0).IntValue <> 0 Then

            Try
                sValue = CUtils.GetGUI_TimeValue(a_args(1).Value)
                Return sValue
            Catch ex As Exception
                Return "0"
            End Try
        Else
            Try
                sValue = CUtils.GetFF_TimeValue(a_args(1).Value)
                If sValue = "" Then
                    Return a_args(2).Value
                End If
                Return sValue
            Catch ex As Exception
                Return a_args(2).Value
            End Try
        End If
    End Function

    ''' <summary>
    ''' Only the device-to-GUI direction converts anything. When the click argument is zero, the
    ''' error text argument is returned as it is.
    ''' </summary>
    Public Shared Function ConvertTimeValueToTimeStamp(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        Dim sValue As String
        If a_args(CDateTimeConstants.nClickIndex).IntValue <> 0 Then
            Try
                sValue = CUtils.GetGUI_TimeStamp(a_args(CDateTimeConstants.nDimValueIndex).Value)
                Return sValue
            Catch ex As Exception
                Dim dtZeroLevel As DateTime = Nothing
                dtZeroLevel = dtZeroLevel.AddYears(1970 + 1) 'FF_TIME_VALUE_Zero_level_year
                Return dtZeroLevel.ToString(CUtils.GetFFTimeOfDayFormat())
            End Try
        Else
            Return a_args(CDateTimeConstants.nErrorOccuredTextIndex).Value
        End If

    End Function

    ''' <summary>
    ''' The first two arguments are sorted so that fRefVal holds the larger one, and the deviation
    ''' is the absolute difference. Argument 2 = 0 gives a range below zero, and any other value
    ''' gives a range above zero. For example, 10.5 and 3 give 7.5, so the result is "-7.5..0" or
    ''' "0..7.5".
    ''' </summary>
    Public Shared Function GetRangeForDeviation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String

        Dim fOffset As Single
        Dim fRefVal As Single

        If a_args(0).DoubleValue > a_args(1).DoubleValue Then
            fRefVal = CUtils.AdjustDoubleToSingle(a_args(0).DoubleValue)
            fOffset = CUtils.AdjustDoubleToSingle(a_args(1).DoubleValue)
        Else
            fRefVal = CUtils.AdjustDoubleToSingle(a_args(1).DoubleValue)
            fOffset = CUtils.AdjustDoubleToSingle(a_args(0).DoubleValue)
        End If
        Try

            Dim fDeviation As Single = Math.Abs(fRefVal - fOffset)

            ' Commas are replaced as in GetRangePlusMinusPercent, so the range keeps its dots.
            If a_args(2).IntValue = 0 Then
                Return CStr(-fDeviation).Replace(",", ".") & "..0"
            Else
                Return "0.." & CStr(fDeviation).Replace(",", ".")
            End If
        Catch ex As Exception
            If a_args(2).IntValue = 0 Then
                Return Single.MinValue.ToString.Replace(",", ".") & "..0"
            Else
                Return "0.." & Single.MaxValue.ToString.Replace(",", ".")
            End If
        End Try

    End Function

    ''' <summary>
    ''' Each bound moves outward by argument 2 percent of its own magnitude, because Math.Abs keeps
    ''' the adjustment subtracted from the minimum and added to the maximum. For example, 10 and 20
    ''' at 5% give "9.5..21", and a minimum of -10 becomes -10.5.
    ''' </summary>
    Public Shared Function GetRangePlusMinusPercent(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String

        Dim fMax As Single
        Dim fMin As Single

        If a_args(0).DoubleValue > a_args(1).DoubleValue Then
            fMax = CUtils.AdjustDoubleToSingle(a_args(0).DoubleValue)
            fMin = CUtils.AdjustDoubleToSingle(a_args(1).DoubleValue)
        Else
            fMax = CUtils.AdjustDoubleToSingle(a_args(1).DoubleValue)
            fMin = CUtils.AdjustDoubleToSingle(a_args(0).DoubleValue)
        End If

        Try
            fMin = fMin - Math.Abs(fMin * CSng(a_args(2).DoubleValue / 100))
        Catch ex As Exception
            fMin = Single.MinValue
        End Try
        Try
            fMax = fMax + Math.Abs(fMax * CSng(a_args(2).DoubleValue / 100))
        Catch ex As Exception
            fMax = Single.MaxValue
        End Try

        ' Replacing commas with dots keeps the ".." separator readable when the current culture
        ' writes decimals with a comma.
        Return fMin.ToString.Replace(",", ".") & ".." & fMax.ToString.Replace(",", ".")

    End Function

    ''' <summary>
    ''' Both factory functions hand the argument array and environment straight to a new control
    ''' object and return it.
    ''' </summary>
    Public Shared Function ParameterProtection(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Global.MIDETRA.DTM.PrivateFunctions.IExternGUIControl

        Return New CFFParameterProtection(a_args, a_env)
    End Function

    Public Shared Function ViewMeasurement(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Global.MIDETRA.DTM.PrivateFunctions.IExternGUIControl

        Return New CFFMeasurement(a_args, a_env)
    End Function
End Class
End Namespace
