' Shared helpers that convert hex-encoded values to display text and back, show messages whose
' text may be looked up in a dictionary, and read tables from XML files. The hex layer builds up
' in steps: DecodeNibble feeds HexToByte, which feeds HexTo_U16 and HexTo_U32. GetLongFromHex and
' GetHexFromLong use RotateHexString to handle byte order. On top of these, each GetFF_ function
' writes the hex layout that its GetGUI_ partner reads. The GetGUI_ and GetFF_ conversions report
' failure as an empty string instead of throwing. GetValueList reads a table through GetTable,
' which warns about a missing file through FrameMessage, and ValueListToArray splits that list
' back into pairs.
Imports IXRIRIO.TurboDataSet
Imports JALDETO.GUI
Imports MIDETRA.DTM.PrivateFunctions

Namespace GeneralUse
''' <summary>
''' common useful functions
''' </summary>
''' <remarks></remarks>
Friend Class CUtils


    ''' <summary>
    ''' The caption names the failing method's reflected type and name. The message adds the
    ''' executing assembly and the exception's Source and Message, and is shown as an OK-only error
    ''' box; unlike FrameMessage, nothing here is looked up in a dictionary.
    ''' </summary>
    Friend Shared Sub ShowException(ByVal a_MethodBase As System.Reflection.MethodBase, ByVal ex As Exception, _
    ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)

        Dim Caption As String = "Exception occured in " & a_MethodBase.ReflectedType.ToString & "." & a_MethodBase.Name
        Dim Message As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & a_MethodBase.ReflectedType.ToString & "." & a_MethodBase.Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message

        a_env.ShowMessage(Message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
    End Sub

    'generally used to read  Message for user
    Friend Shared Function FrameMessage(ByVal a_env As IAppEnvironment, _
                                        ByVal a_Message As String, _
                                        ByVal a_Caption As String, _
                                        ByVal a_Btns As MessageBoxButtons, _
                                        ByVal a_Icon As MessageBoxIcon, _
                                        ByVal a_defaultBtn As MessageBoxDefaultButton) _
                                            As DialogResult

        ' A new translator is loaded with the private dictionary and run on every call, so lookups
        ' follow a_env.Language at the moment of the call.
        Dim l_Translator As New CJaldetoPrivateGUITranslator(a_env)
        l_Translator.AddDictionaryFile("PrFunc_ff45dd02")
        l_Translator.RunTranslation(a_env.Language)

        ' Text starting with "$" is a dictionary key: the "$" is stripped and the entry is shown
        ' instead, e.g. "$cpt_IFC300FlowDTM" looks up "cpt_IFC300FlowDTM". Any other text is shown
        ' unchanged. A Nothing message or caption throws at StartsWith.
        If a_Message.StartsWith("$") Then
            a_Message = l_Translator.GetEntry(a_Message.Remove(0, 1))
        End If

        If a_Caption.StartsWith("$") Then
            a_Caption = l_Translator.GetEntry(a_Caption.Remove(0, 1))
        End If

        Return a_env.ShowMessage(a_Message, a_Caption, a_Btns, a_Icon, a_defaultBtn)
    End Function

    ''' <summary>
    ''' Clamps to the Single range before narrowing, so 1e40 becomes Single.MaxValue and -1e40
    ''' becomes Single.MinValue; NaN fails both comparisons and passes through.
    ''' </summary>
    Friend Shared Function AdjustDoubleToSingle(ByVal a_Dbl As Double) As Single

        If a_Dbl > System.Single.MaxValue Then
            a_Dbl = System.Single.MaxValue
        ElseIf a_Dbl < System.Single.MinValue Then
            a_Dbl = System.Single.MinValue

        End If

        Return CSng(a_Dbl)
    End Function

    ''' <summary>
    ''' Returns current Disp0Date#Format
    ''' </summary>
    ''' <returns>
    ''' </returns>
    ''' <remarks></remarks>
    Friend Shared Function GetFFDateFormat() As String
        ' The year here has two digits; GetFFTimeOfDayFormat differs only in its four-digit year.
        ' With "." and ":" as separators this gives "dd.MM.yy HH:mm:ss.fff".
        Dim DateSep As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
        Dim TimeSep As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator

        Return "dd" & DateSep & "MM" & DateSep & "yy HH" & TimeSep & "mm" & TimeSep & "ss.fff"
    End Function

    Friend Shared Function GetFFTimeOfDayFormat() As String
        Dim DateSep As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
        Dim TimeSep As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator

        Return "dd" & DateSep & "MM" & DateSep & "yyyy HH" & TimeSep & "mm" & TimeSep & "ss.fff"
    End Function

    ''' <summary>
    ''' Decodes the 14-digit layout written by GetFF_Date. Digits 0-3 hold seconds*1000+milliseconds
    ''' big-endian, followed by one byte each for minute, hour, day, month and year, each masked to
    ''' its low bits. Example: "30391E0E050318" gives 12345, 30, 14, 5, 3 and 24, i.e. "05.03.24
    ''' 14:30:12.345" with "." and ":" separators.
    ''' </summary>
    Friend Shared Function GetGUI_DateTime(ByVal a_FFDate As String) As String
        Dim TimeSep As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
        Dim DateSep As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator

        ' Short or malformed input does not throw, because the hex helpers decode out-of-range
        ' positions and non-hex digits as 0 and the fields come out as zeros; a Nothing input does
        ' reach the Catch.
        Try
            Dim l_StrMilliSec As String = (Integer.Parse(HexTo_U16(a_FFDate, 0)) Mod 1000).ToString
            ' Both padding steps are needed to reach three digits, e.g. 12005 Mod 1000 = 5 becomes
            ' "005".
            If l_StrMilliSec.Length < 3 Then
                l_StrMilliSec = "0" + l_StrMilliSec
            End If
            If l_StrMilliSec.Length < 3 Then
                l_StrMilliSec = "0" + l_StrMilliSec
            End If

            ' Seconds are not masked, so the largest 16-bit value 65535 shows 65.
            Dim l_StrSeconds As String = (Integer.Parse(HexTo_U16(a_FFDate, 0)) \ 1000).ToString
            If l_StrSeconds.Length < 2 Then
                l_StrSeconds = "0" & l_StrSeconds
            End If
            Dim l_StrMinutes As String = (HexToByte(a_FFDate, 4) And 63).ToString
            If l_StrMinutes.Length < 2 Then
                l_StrMinutes = "0" & l_StrMinutes
            End If
            Dim l_StrHours As String = (HexToByte(a_FFDate, 6) And 31).ToString
            If l_StrHours.Length < 2 Then
                l_StrHours = "0" & l_StrHours
            End If

            Dim l_StrDay As String = (HexToByte(a_FFDate, 8) And 31).ToString
            If l_StrDay.Length < 2 Then
                l_StrDay = "0" & l_StrDay
            End If
            Dim l_StrMonth As String = (HexToByte(a_FFDate, 10) And 63).ToString
            If l_StrMonth.Length < 2 Then
                l_StrMonth = "0" & l_StrMonth
            End If
            Dim l_StrYear As String = (HexToByte(a_FFDate, 12) And 127).ToString
            If l_StrYear.Length < 2 Then
                l_StrYear = "0" & l_StrYear
            End If

            Return l_StrDay & DateSep & l_StrMonth & DateSep & l_StrYear & " " & l_StrHours & TimeSep & l_StrMinutes & TimeSep & l_StrSeconds & "." & l_StrMilliSec

        Catch

            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Inverse of GetGUI_DateTime. After spaces are removed, the first 8 characters must be the
    ''' date: two-digit day, month and year with one-character separators. Example: "05.03.24
    ''' 14:30:12.345" gives 12*1000+345 = 12345 = "3039", then 1E, 0E, 05, 03, 18, i.e.
    ''' "30391E0E050318".
    ''' </summary>
    Friend Shared Function GetFF_Date(ByVal a_GUIDate As String) As String
        Dim l_StrArray() As String

        Dim TimeSep As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
        Dim DateSep As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
        Try

            a_GUIDate = a_GUIDate.Replace(" ", "")
            Dim l_StrDate As String = a_GUIDate.Substring(0, 8)
            ' Removes the date text, leaving "14:30:12.345" in the example.
            Dim l_StrTime As String = a_GUIDate.Replace(l_StrDate, "")
            l_StrArray = l_StrDate.Split(DateSep)
            Dim l_CurValue As Integer = Integer.Parse(l_StrArray(0))
            ' Any range failure, parse error or missing part returns an empty string rather than a
            ' partial value.
            If l_CurValue < 1 Or l_CurValue > 31 Then Return ""
            Dim l_SDay As String = GetHexFromLong(l_CurValue, 2, True)
            l_CurValue = Integer.Parse(l_StrArray(1))
            If l_CurValue < 1 Or l_CurValue > 12 Then Return ""
            Dim l_SMonth As String = GetHexFromLong(l_CurValue, 2, True)
            l_CurValue = Integer.Parse(l_StrArray(2))
            If l_CurValue > 99 Then Return ""
            Dim l_SYear As String = GetHexFromLong(l_CurValue, 2, True)

            l_StrArray = l_StrTime.Split(TimeSep)
            l_CurValue = Integer.Parse(l_StrArray(0))

            If l_CurValue > 23 Then Return ""
            Dim l_SHours As String = GetHexFromLong(l_CurValue, 2, True)
            l_CurValue = Integer.Parse(l_StrArray(1))
            If l_CurValue > 59 Then Return ""
            Dim l_SMinutes As String = GetHexFromLong(l_CurValue, 2, True)
            l_StrArray = l_StrArray(2).Split("."c)
            ' The fraction is parsed as a plain integer, so "12.345" gives 12345 but "12.5" gives
            ' 12005; a time without "." has no second element and ends in the Catch.
            l_CurValue = Integer.Parse(l_StrArray(0)) * 1000 + Integer.Parse(l_StrArray(1))
            If l_CurValue > 59999 Then Return ""
            Dim l_SSeconds As String = GetHexFromLong(l_CurValue, 4, True)
            ' The field order matches the offsets GetGUI_DateTime reads: seconds at 0, minutes at
            ' 4, hours at 6, day at 8, month at 10 and year at 12.
            Return l_SSeconds & l_SMinutes & l_SHours & l_SDay & l_SMonth & l_SYear
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Reads 8 hex digits of milliseconds and 4 of day count, MSB first, and adds them to year 1
    ''' plus CFF.TIME_OF_DAY_ZEROLEVEL years. Example: "000005DC0001" is one day and 1500 ms after
    ''' that base. A result outside the Date range throws and returns an empty string.
    ''' </summary>
    Friend Shared Function GetGUI_TimeOfDay(ByVal a_TiOfDay As String) As String
        Dim l_Days As Integer
        Dim l_Milliseconds As Long
        Dim l_BaseDate As New Date

        Try


            l_BaseDate = l_BaseDate.AddYears(CFF.TIME_OF_DAY_ZEROLEVEL)
            l_Milliseconds = Long.Parse(HexTo_U32(a_TiOfDay, 0))
            l_Days = Integer.Parse(HexTo_U16(a_TiOfDay, 8))
            l_BaseDate = l_BaseDate.AddDays(l_Days)
            l_BaseDate = l_BaseDate.AddMilliseconds(l_Milliseconds)

            Return l_BaseDate.ToString(GetFFTimeOfDayFormat)

        Catch

            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Parses with the four-digit-year pattern and MainModule.NumberFormat_EN, then splits the
    ''' distance from the same base into whole days and the milliseconds left in the day. One day
    ''' and 1.5 s after the base gives "000005DC" &amp; "0001"; days above 65535 keep only their low
    ''' four hex digits.
    ''' </summary>
    Friend Shared Function GetFF_TimeOfDay(ByVal a_GUITiOfDay As String) As String
        Try

            Dim l_BaseDate As New Date
            l_BaseDate = l_BaseDate.AddYears(CFF.TIME_OF_DAY_ZEROLEVEL)
            Dim l_InputDate As Date = Date.ParseExact(a_GUITiOfDay, GetFFTimeOfDayFormat, MainModule.NumberFormat_EN)
            Dim l_TimeSpan As TimeSpan = l_InputDate.Subtract(l_BaseDate)
            Dim l_Days As Integer = l_TimeSpan.Days
            Dim l_Milliseconds As Long = CLng(l_TimeSpan.Hours * 3600 + l_TimeSpan.Minutes * 60 + l_TimeSpan.Seconds) * 1000 + CLng(l_TimeSpan.Milliseconds)

            Return GetHexFromLong(l_Milliseconds, 8, True) + GetHexFromLong(l_Days, 4, True)
        Catch

            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Shows the same 12-digit layout as "days#milliseconds", e.g. "000005DC0001" gives "1#1500".
    ''' </summary>
    Friend Shared Function GetGUI_TimeDifference(ByVal a_TiDiff As String) As String
        Dim l_Days As Integer
        Try

            Dim l_Milliseconds As Long = Long.Parse(HexTo_U32(a_TiDiff, 0))
            l_Days = Integer.Parse(HexTo_U16(a_TiDiff, 8))
            Return l_Days.ToString + "#" + l_Milliseconds.ToString
        Catch
            Return ""
        End Try
    End Function

    Friend Shared Function GetFF_TimeDifference(ByVal a_GUITimeDiff As String) As String
        Try
            ' Text without "#" or with non-numeric parts ends in the Catch.
            Dim l_StrArray() As String = a_GUITimeDiff.Split("#"c)
            Dim l_Days As Integer = Integer.Parse(l_StrArray(0))
            Dim l_Milliseconds As Long = Long.Parse(l_StrArray(1))
            ' Days must fit the 4-digit field (0 to 65535), while milliseconds are held below 2^28
            ' = 268435456, which is narrower than the 8-digit field allows.
            If l_Days >= 65536 Or l_Days < 0 Then Return ""
            If l_Milliseconds >= 268435456 Or l_Milliseconds < 0 Then Return ""

            Return GetHexFromLong(l_Milliseconds, 8, True) + GetHexFromLong(l_Days, 4, True)
        Catch
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Reads the whole string MSB first as a signed Long, so 16 digits with the top bit set give a
    ''' negative number: "FFFFFFFFFFFFFFFF" gives "-1".
    ''' </summary>
    Friend Shared Function GetGUI_TimeValue(ByVal a_TimeValue As String) As String
        Try
            Return (GetLongFromHex(a_TimeValue, True)).ToString
        Catch
            Return ""
        End Try
    End Function

    Friend Shared Function GetFF_TimeValue(ByVal a_GUITimeValue As String) As String
        Try


            ' Writes 16 hex digits, with negatives in two's complement, so "-1" round-trips
            ' through GetGUI_TimeValue.
            Return GetHexFromLong(Long.Parse(a_GUITimeValue), 16, True)
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Counts the value in 1/32 ms from 1 January 1972, which is year 1 plus 1971 years. Example:
    ''' "0000000000007D00" = 32000, /32 = 1000 ms, giving "01.01.1972 00:00:01.000" with "." and ":"
    ''' separators.
    ''' </summary>
    Friend Shared Function GetGUI_TimeStamp(ByVal a_TimeValue As String) As String
        Dim l_Dbl As Double
        Dim l_TimeSpan As TimeSpan
        Dim l_BaseDate As New Date
        Try
            l_Dbl = GetLongFromHex(a_TimeValue, True)
            l_Dbl = l_Dbl / 32
            l_TimeSpan = TimeSpan.FromMilliseconds(l_Dbl)
            l_BaseDate = l_BaseDate.AddYears(1971)
            l_BaseDate = l_BaseDate.Add(l_TimeSpan)

            Return l_BaseDate.ToString(GetFFTimeOfDayFormat)

        Catch

            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads the file anew from XMLData under the application path on each call. A missing file
    ''' shows a warning whose caption is translated but whose message, lacking "$", is not, and
    ''' returns Nothing; GetValueList checks for that.
    ''' </summary>
    Friend Shared Function GetTable(ByVal a_FileName As String, ByVal a_TableName As String, ByVal a_env As IAppEnvironment) As CTurboDataTable
        'Reads the Data for the DTM from an XML and puts it into a CTurboDataSet and returns the table that needs to be used

        Dim l_File As String = a_env.AppPath & "\XMLData\" & a_FileName
        Dim l_DataSet As New CTurboDataSet

        'Check if file exists
        If System.IO.File.Exists(l_File) = True Then
            l_DataSet.readXml(l_File)
        Else
            FrameMessage(a_env, "File not found! - " & l_File, "$cpt_IFC300FlowDTM", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Return Nothing
        End If

        Return l_DataSet.getTable(a_TableName)

    End Function


    ''' <summary>
    ''' A row index of -1 means the key was not found and gives String.Empty, so callers cannot tell
    ''' a missing key from an empty cell.
    ''' </summary>
    Public Shared Function GetItem(ByVal a_Table As CTurboDataTable, ByVal a_ItemCol As String, ByVal a_KeyCol As String, ByVal a_key As String) As String

        Dim l_Row As Integer = a_Table.findRowIndex(a_Table.indexOfColumn(a_KeyCol), a_key)


        If l_Row <> -1 Then
            Return a_Table.getItem(a_ItemCol, l_Row)
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Joins a_Name1 and a_Name2 of each row of DTMDataModel.xml, e.g. rows (1, mm) and (2, inch)
    ''' give "1:mm;2:inch". A missing file gives an empty string; so does an exception, shown with
    ''' its Source as caption.
    ''' </summary>
    Friend Shared Function GetValueList(ByVal a_TableName As String, ByVal a_Name1 As String, ByVal a_Name2 As String, ByVal a_env As IAppEnvironment) As String
        'Returns all Datavalue as Separate string

        Dim l_ValueList As String = String.Empty
        Try

            Dim l_Table As CTurboDataTable = GetTable("DTMDataModel.xml", a_TableName, a_env)
            If Not IsNothing(l_Table) Then

                For i As Integer = 0 To l_Table.getRowCount - 1
                    l_ValueList &= l_Table.getItem(a_Name1, i) & ":" & l_Table.getItem(a_Name2, i) & ";"
                Next

                ' This drops the trailing ";". With zero rows the list stays empty.
                If l_ValueList <> String.Empty Then l_ValueList = l_ValueList.Remove(l_ValueList.Length - 1, 1)
            End If

            Return l_ValueList
        Catch ex As Exception
            FrameMessage(a_env, ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Cuts each entry at its first ":", so later colons stay in the value: "1:mm;2:a:b" gives
    ''' {"1","mm"} and {"2","a:b"}. An entry without ":" makes Remove throw and returns Nothing. An
    ''' empty list counts as such an entry, since Split returns it as one empty entry.
    ''' </summary>
    Friend Shared Function ValueListToArray(ByVal a_VList As String) As String(,)
        'Returns Datavalues as array

        Try

            Dim l_VListArray() As String = Split(a_VList, ";")
            Dim l_Names() As String = New String(1) {}
            Dim l_VListValue(l_VListArray.Length - 1, 1) As String


            For i As Integer = 0 To l_VListArray.Length - 1
                l_Names = Split(l_VListArray(i), ":")
                l_VListValue(i, 0) = l_Names(0)
                l_VListValue(i, 1) = l_VListArray(i).Remove(0, l_Names(0).Length + ":".Length)
            Next


            Return l_VListValue
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Friend Shared Function IsValidHexString(ByVal a_str As String) As Boolean

        '   - str-length MUST be even!
        '   - only (lower case) 0..9 and a..f allowed
        If a_str.Length Mod 2 <> 0 Then Return False
        ' Lowercasing first lets uppercase digits pass too. An empty string has even length and
        ' returns True.
        a_str = a_str.ToLower
        For i As Integer = 0 To a_str.Length - 1
            Dim l_CurrentChar As String = a_str.Substring(i, 1)
            If l_CurrentChar < "0" OrElse l_CurrentChar > "9" Then
                If l_CurrentChar < "a" OrElse l_CurrentChar > "f" Then
                    Return False
                End If
            End If
        Next
        ' if we got here...
        Return True
    End Function

#Region " hex to number functions "

    ''' <summary>
    ''' Accepts digits in either case; any other character decodes to 0, so "G1" reads as 0x01.
    ''' </summary>
    Private Shared Function DecodeNibble(ByVal a_c As Char) As Byte
        Dim l_DecodedValue As Byte = 0
        Try
            Select Case a_c
                Case "0"c To "9"c
                    l_DecodedValue = CByte(AscW(a_c) - AscW("0"c))
                Case "A"c To "F"c
                    l_DecodedValue = CByte(AscW(a_c) - AscW("A"c) + 10)
                Case "a"c To "f"c
                    l_DecodedValue = CByte(AscW(a_c) - AscW("a"c) + 10)
                Case Else
                    Return 0
            End Select

            Return l_DecodedValue

        Catch ex As Exception

            Return l_DecodedValue

        End Try

    End Function

    ''' <summary>
    ''' Valid start positions run from 0 to Length-2. Outside that the function ends without Return
    ''' and gives the Byte default 0. "1E" gives 1*16+14 = 30, and the largest value, 255, fits the
    ''' Byte arithmetic.
    ''' </summary>
    Friend Shared Function HexToByte(ByVal a_HexStr As String, ByVal a_StartPos As Integer) As Byte
        If a_StartPos >= 0 And a_StartPos <= a_HexStr.Length - 2 Then

            '   read 2 nibbles into a single byte
            Try
                Return DecodeNibble(a_HexStr.Chars(a_StartPos)) * CType(16, Byte) + DecodeNibble(a_HexStr.Chars(a_StartPos + 1))
            Catch ex As Exception
                Return 0
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns decimal text that callers parse back, e.g. "3039" gives "12345"; a start position
    ''' too near the end gives "0".
    ''' </summary>
    Friend Shared Function HexTo_U16(ByVal a_HexStr As String, ByVal a_StartPos As Integer) As String
        If a_StartPos >= 0 And a_StartPos <= a_HexStr.Length - 4 Then

            '   read 2 bytes into an Integer
            Try
                Dim l_Value As Integer = HexToByte(a_HexStr, a_StartPos) * 256 + HexToByte(a_HexStr, a_StartPos + 2)
                Return l_Value.ToString
            Catch ex As Exception
                Return "0"
            End Try
        Else
            Return "0"
        End If
    End Function

    Friend Shared Function HexTo_U32(ByVal a_HexStr As String, ByVal a_StartPos As Integer) As String
        If a_StartPos >= 0 And a_StartPos <= a_HexStr.Length - 8 Then

            '   read 4 bytes into a Long
            Try
                ' The Long multipliers keep "FFFFFFFF" from overflowing, so it gives "4294967295";
                ' "000005DC" gives "1500".
                Dim l_Value As Long = HexToByte(a_HexStr, a_StartPos) * CType(16777216, Long) + _
                    HexToByte(a_HexStr, a_StartPos + 2) * CType(65536, Long) + _
                    HexToByte(a_HexStr, a_StartPos + 4) * CType(256, Long) + _
                    HexToByte(a_HexStr, a_StartPos + 6)
                Return l_Value.ToString
            Catch ex As Exception
                Return "0"

            End Try

        Else
            Return "0"

        End If
    End Function


#End Region


    ''' <summary>
    ''' Reverses the order of the two-character pairs, e.g. "0A0B0C" becomes "0C0B0A", which turns
    ''' LSB-first text into MSB-first and back; the input is expected to have even length.
    ''' </summary>
    Friend Shared Function RotateHexString(ByVal a_str As String) As String
        'Usage consideration:
        'the order of MSB/LSB in a string concerning a Long value is different
        'between GUI, IEC61508 part 3 and the EDD for common Types.
        Dim l_ReturnValue As String = ""
        For i As Integer = a_str.Length - 2 To 0 Step -2
            l_ReturnValue &= a_str.Substring(i, 2)
        Next

        Return l_ReturnValue

    End Function

    ''' <summary>
    ''' Converts a hex string into a Long value.
    ''' </summary>
    ''' <param name="a_Hex"></param>
    ''' <param name="a_MSB_Filst"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetLongFromHex(ByVal a_Hex As String, ByVal a_MSB_Filst As Boolean) As Long


        ' "3930" is rotated to 0x3039 = 12345. Empty text or more than 16 significant digits make
        ' Long.Parse throw, which the GetGUI_ callers catch.
        If a_MSB_Filst = False Then
            a_Hex = RotateHexString(a_Hex)
        End If

        Return Long.Parse(a_Hex, System.Globalization.NumberStyles.HexNumber)

    End Function

    ''' <summary>
    ''' If input value CLng is greater than length of string, then last-length
    ''' string characters will return.
    ''' </summary>
    ''' <param name="a_Long"></param>
    ''' <param name="a_StrLen"></param>
    ''' <param name="a_MSB_Filst"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetHexFromLong(ByVal a_Long As Long, ByVal a_StrLen As Integer, ByVal a_MSB_Filst As Boolean) As String

        ' Pads lengths above the 16 digits of X16, which allows a_StrLen up to 48.
        Const l_StrConst As String = "00000000000000000000000000000000"


        Dim l_ReturnValue As String = String.Format("{0:X16}", a_Long)
        ' Lengths up to 16 keep the rightmost a_StrLen digits: 70000 (0x11170) with length 4 gives
        ' "1170", and 1500 with length 8 gives "000005DC".
        If l_ReturnValue.Length >= a_StrLen Then
            l_ReturnValue = l_ReturnValue.Remove(0, l_ReturnValue.Length - a_StrLen)
        Else
            l_ReturnValue = l_StrConst.Substring(0, a_StrLen - l_ReturnValue.Length) + l_ReturnValue
        End If

        ' With the flag False, "000005DC" becomes "DC050000".
        If a_MSB_Filst = False Then
            l_ReturnValue = RotateHexString(l_ReturnValue)
        End If

        Return l_ReturnValue

    End Function

End Class
End Namespace
