Imports System.Globalization
Imports MIDETRA.DTM.Model.DataModel
Imports LANTAVIA.Libraries.ProcessModel
Imports PrFunc_ff45dd02
Imports PrFunc_ff45dd02.GeneralUse

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The checks, hooks, conversions and ranges of CFunctionCalls.
''' </summary>
Public Class CFunctionCallsTests

    ''' <summary>
    ''' One host per test instance collects the messages and holds the current Action that the
    ''' functions read.
    ''' </summary>
    Private m_Host As New CTestHost

    ''' <summary>
    ''' xUnit runs this constructor before each test, so the culture is reset every time.
    ''' </summary>
    Public Sub New()
        ' The date formats take their separators from the current culture.
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>Plain values are handed in as CValueArgument, as the host does for read-only values.</summary>
    Friend Shared Function Args(ByVal ParamArray aobjValues() As Object) As IFunctionArgument()
        ' Plain values are wrapped, while values that already are arguments pass through
        ' unchanged. A CHostArgument handed in can therefore be read back after a function writes
        ' to it.
        Return Array.ConvertAll(aobjValues, Function(o) If(TypeOf o Is IFunctionArgument, CType(o, IFunctionArgument), New CValueArgument(New CProcessValue(o))))
    End Function

    <Fact()> _
    Public Sub DeviceValidation_LoadedByName_ReportsEachMismatchWithItsMessage()
        ' The assembly is loaded by name and DeviceValidation is invoked through reflection, as
        ' the host does, rather than called directly.
        Dim objLoader As New CRemoteLoader(Nothing)
        Dim objAssembly As Reflection.Assembly = objLoader.LoadAssembly("PrFunc_ff45dd02")
        Dim astrMessages() As String = {"The device's manufacturer", "The device type", "The device revision", "The device description revision"}
        ' With nMismatch -1, all four arguments are "1", giving True and no message. With 0 to 3,
        ' the argument at that position is "9", giving False and exactly one message that starts
        ' with that position's text.
        For nMismatch As Integer = -1 To 3
            Dim objArgs(3) As IFunctionArgument
            For i As Integer = 0 To 3
                objArgs(i) = New CHostArgument(If(i = nMismatch, "9", "1"), "", "1")
            Next
            Dim objParams() As Object = {objArgs, m_Host}
            Dim objResult As Object = Nothing
            m_Host.Messages.Clear()
            ' InvokeFunction reports whether the call itself ran, and the validation result
            ' arrives in objResult.
            Assert.True(objLoader.InvokeFunction(objLoader.GetInvokeMethode(objAssembly, "GeneralUse.CFunctionCalls.DeviceValidation", objParams, Nothing), objParams, objResult))
            Assert.Equal(nMismatch = -1, CBool(objResult))
            If nMismatch = -1 Then
                Assert.Empty(m_Host.Messages)
            Else
                Assert.StartsWith(astrMessages(nMismatch), Assert.Single(m_Host.Messages))
            End If
        Next
    End Sub

    <Fact()> _
    Public Sub ProtectionChecks_FollowBit128()
        ' Writing is refused when bit 128 is set: &H85 is 133 = 128 + 5, while &H5 lacks the bit.
        Assert.False(CFunctionCalls.PreWrite_CheckProtection(Args(&H85), m_Host))
        Assert.True(CFunctionCalls.PreWrite_CheckProtection(Args(&H5), m_Host))

        ' the warning only while the view is filled from the device
        CFunctionCalls.PostRead_AccessProtection(Args(&H80), m_Host)
        Assert.Empty(m_Host.Messages)
        m_Host.Action = TCurrentAction.caf_SetViewFromDevice
        ' &H7F is 127, below bit 128, so even while the view is filled from the device no warning
        ' is given.
        CFunctionCalls.PostRead_AccessProtection(Args(&H7F), m_Host)
        Assert.Empty(m_Host.Messages)
        CFunctionCalls.PostRead_AccessProtection(Args(&H80), m_Host)
        Assert.Equal("The device is write-locked: no parameter can be written.", Assert.Single(m_Host.Messages))

        Dim objAccess As New CHostArgument("133")
        ' With 1, the access value 133 loses bit 128 and becomes 5. With 3, it stays 5. With 2,
        ' bit 128 is set again, giving 133.
        CFunctionCalls.PostWrite_WriteLock(Args(1, objAccess), m_Host)
        Assert.Equal(5, objAccess.IntValue)
        CFunctionCalls.PostWrite_WriteLock(Args(3, objAccess), m_Host)
        Assert.Equal(5, objAccess.IntValue)
        CFunctionCalls.PostWrite_WriteLock(Args(2, objAccess), m_Host)
        Assert.Equal(133, objAccess.IntValue)

        ' With 1 as the first argument, the write is allowed only when the second argument has bit
        ' 128 set (192 does, 64 does not). With 0, the value 64 is allowed and 8 is refused.
        Assert.True(CFunctionCalls.PreWrite_BlockModeDependentParameter(Args(1, 128 + 64), m_Host))
        Assert.False(CFunctionCalls.PreWrite_BlockModeDependentParameter(Args(1, 64), m_Host))
        Assert.True(CFunctionCalls.PreWrite_BlockModeDependentParameter(Args(0, 64), m_Host))
        Assert.False(CFunctionCalls.PreWrite_BlockModeDependentParameter(Args(0, 8), m_Host))
    End Sub

    <Fact()> _
    Public Sub PostEdit_BlockMode_WarnsOncePerInconsistency()
        ' consistent first, which clears what earlier calls left
        CFunctionCalls.PostEdit_BlockMode(Args(1, 8, &H28, 32), m_Host)
        Assert.Empty(m_Host.Messages)
        CFunctionCalls.PostEdit_BlockMode(Args(1, 16, &H8, 32), m_Host)
        CFunctionCalls.PostEdit_BlockMode(Args(1, 16, &H8, 32), m_Host)
        Dim strMessage As String = Assert.Single(m_Host.Messages)
        Assert.Contains("target mode", strMessage)
        Assert.Contains("normal mode", strMessage)
        Assert.EndsWith("Please correct the parameters.", strMessage)

        ' mode 2 checks the initial mask only; consistent again re-arms it
        CFunctionCalls.PostEdit_BlockMode(Args(2, 16, &H28, 32), m_Host)
        CFunctionCalls.PostEdit_BlockMode(Args(2, 16, &H8, 32), m_Host)
        Assert.Equal(2, m_Host.Messages.Count)
        Assert.DoesNotContain("target mode", m_Host.Messages(1))

        ' mode 0 also sets the array items, as PostRead_BlockMode does
        Dim objItem As New CHostArgument("0")
        ' In mode 0 the sixth argument is an array item, and PostEdit_BlockMode sets it read-only.
        CFunctionCalls.PostEdit_BlockMode(Args(0, 0, 0, 0, 0, objItem), m_Host)
        Assert.Equal(TTreeItemFlags.tif_ReadOnly, objItem.TreeItemFlags)
    End Sub

    <Fact()> _
    Public Sub PostRead_BlockMode_DisablesOrLocksArrayItemsByModeBits()
        Dim objItems() As CHostArgument = {New CHostArgument("0"), New CHostArgument("0"), New CHostArgument("0"), New CHostArgument("0")}
        ' With these arguments, the first two items are disabled and the other two read-only. The
        ' read-only flag preset on item 0 is overwritten.
        Dim objArgs() As IFunctionArgument = Args(0, 16, 0, 0, 2, objItems(0), objItems(1), objItems(2), objItems(3))
        objItems(0).TreeItemFlags = TTreeItemFlags.tif_ReadOnly
        CFunctionCalls.PostRead_BlockMode(objArgs, m_Host)
        Assert.Equal({TTreeItemFlags.tif_Disabled, TTreeItemFlags.tif_Disabled, TTreeItemFlags.tif_ReadOnly, TTreeItemFlags.tif_ReadOnly}, Array.ConvertAll(objItems, Function(a) a.TreeItemFlags))

        ' With 128 as the second argument, all four items are disabled.
        objArgs(1) = New CHostArgument("128")
        CFunctionCalls.PostRead_BlockMode(objArgs, m_Host)
        Assert.All(objItems, Sub(a) Assert.Equal(TTreeItemFlags.tif_Disabled, a.TreeItemFlags))

        ' With 0 as the second argument, all four become read-only.
        objArgs(1) = New CHostArgument("0")
        CFunctionCalls.PostRead_BlockMode(objArgs, m_Host)
        Assert.All(objItems, Sub(a) Assert.Equal(TTreeItemFlags.tif_ReadOnly, a.TreeItemFlags))

        ' another execution mode leaves them
        objArgs(0) = New CHostArgument("1")
        objArgs(1) = New CHostArgument("128")
        CFunctionCalls.PostRead_BlockMode(objArgs, m_Host)
        Assert.All(objItems, Sub(a) Assert.Equal(TTreeItemFlags.tif_ReadOnly, a.TreeItemFlags))
    End Sub

    <Fact()> _
    Public Sub ConvertUnsigned_ToHex_PrefixWidthAndErrorText()
        ' 48879 is 0xBEEF, and width 6 pads it to "00BEEF" after the prefix "0x". 74565 is
        ' 0x12345, and width 4 keeps only the low four digits, giving "2345". A non-numeric value
        ' or direction 0 returns the error text.
        Assert.Equal("0x00BEEF", CFunctionCalls.ConvertUnsigned_ToHex(Args(1, "48879", "err", "0x", 6), m_Host))
        Assert.Equal("h2345", CFunctionCalls.ConvertUnsigned_ToHex(Args(1, "74565", "err", "h", 4), m_Host))
        Assert.Equal("err", CFunctionCalls.ConvertUnsigned_ToHex(Args(1, "x12", "err", "0x", 4), m_Host))
        Assert.Equal("err", CFunctionCalls.ConvertUnsigned_ToHex(Args(0, "48879", "err", "0x", 4), m_Host))
    End Sub

    <Fact()> _
    Public Sub FFDateAndTimeOfDay_RoundTripAndRejectBadInput()
        ' Direction 1 turns the FF encoding into dd/MM/yy HH:mm:ss.fff, and direction 0 turns it
        ' back. An impossible day, month, hour or minute, other separators, or an empty string
        ' each give the error text.
        Assert.Equal("15/06/24 13:30:12.055", CFunctionCalls.ConvertFFDate(Args(1, "2F171E0D0F0618", "err"), m_Host))
        Assert.Equal("2F171E0D0F0618", CFunctionCalls.ConvertFFDate(Args(0, "15/06/24 13:30:12.055", "err"), m_Host))
        For Each strBad As String In {"32/06/24 13:30:12.055", "15/13/24 13:30:12.055", "15/06/24 24:30:12.055", "15/06/24 13:60:12.055", "15.06.24", ""}
            Assert.Equal("err", CFunctionCalls.ConvertFFDate(Args(0, strBad, "err"), m_Host))
        Next

        ' The time of day uses a four-digit year and padded fields. The unpadded "2/1/1984 0:0:1"
        ' is refused.
        Assert.Equal("02/01/1984 00:00:01.500", CFunctionCalls.ConvertFFTimeOfDay(Args(1, "000005DC0001", "err"), m_Host))
        Assert.Equal("000005DC0001", CFunctionCalls.ConvertFFTimeOfDay(Args(0, "02/01/1984 00:00:01.500", "err"), m_Host))
        Assert.Equal("err", CFunctionCalls.ConvertFFTimeOfDay(Args(0, "2/1/1984 0:0:1", "err"), m_Host))
    End Sub

    <Fact()> _
    Public Sub FFTimeDifferenceAndTimeValue_LimitsAndSign()
        ' The text form is two numbers joined by "#". The first may be at most 65535 and the
        ' second at most 268435455, and one more on either side, or a number without "#", gives
        ' the error text.
        Assert.Equal("1#1500", CFunctionCalls.ConvertFFTimeDifference(Args(1, "000005DC0001", "err"), m_Host))
        Assert.Equal("0FFFFFFFFFFF", CFunctionCalls.ConvertFFTimeDifference(Args(0, "65535#268435455", "err"), m_Host))
        For Each strBad As String In {"65536#0", "0#268435456", "1500"}
            Assert.Equal("err", CFunctionCalls.ConvertFFTimeDifference(Args(0, strBad, "err"), m_Host))
        Next

        ' The time value is signed and written as 16 hex digits in two's complement, so -1 and
        ' sixteen F's convert both ways. A decimal fraction is refused.
        Assert.Equal("FFFFFFFFFFFFFFFF", CFunctionCalls.ConvertFFTimeValue(Args(0, "-1", "err"), m_Host))
        Assert.Equal("-1", CFunctionCalls.ConvertFFTimeValue(Args(1, "FFFFFFFFFFFFFFFF", "err"), m_Host))
        Assert.Equal("32000", CFunctionCalls.ConvertFFTimeValue(Args(1, "0000000000007D00", "err"), m_Host))
        Assert.Equal("err", CFunctionCalls.ConvertFFTimeValue(Args(0, "1.5", "err"), m_Host))

        ' This conversion works only in direction 1, and direction 0 returns the error text.
        Assert.Equal("01/01/1972 00:00:01.000", CFunctionCalls.ConvertTimeValueToTimeStamp(Args(1, "7D00", "err"), m_Host))
        Assert.Equal("err", CFunctionCalls.ConvertTimeValueToTimeStamp(Args(0, "7D00", "err"), m_Host))
    End Sub

    <Fact()> _
    Public Sub Ranges_UseTheLargerValueAndWidenOutward()
        ' The deviation range spans the difference of the first two values, 10 - 4 = 6. The third
        ' argument sets the side: 0 gives -6..0 and 1 gives 0..6.
        Assert.Equal("-6..0", CFunctionCalls.GetRangeForDeviation(Args(10.0, 4.0, 0), m_Host))
        Assert.Equal("0..6", CFunctionCalls.GetRangeForDeviation(Args(4.0, 10.0, 1), m_Host))
        ' The range runs from the smaller value minus the percent to the larger value plus the
        ' percent, which widens it outward. For 50 and 10 at 10 percent, 10 - 1 = 9 and 50 + 5 =
        ' 55. For -10 and -10, it gives -11..-9.
        Assert.Equal("9..55", CFunctionCalls.GetRangePlusMinusPercent(Args(50.0, 10.0, 10.0), m_Host))
        Assert.Equal("-11..-9", CFunctionCalls.GetRangePlusMinusPercent(Args(-10.0, -10.0, 10.0), m_Host))
        ' a decimal-comma culture still gives dots
        Dim objCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' In de-DE the decimal separator is a comma, yet 10 - 4.5 still comes out as "-5.5..0".
        ' The Finally block restores the culture for the tests that follow.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal("-5.5..0", CFunctionCalls.GetRangeForDeviation(Args(10.0, 4.5, 0), m_Host))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = objCulture
        End Try
    End Sub

End Class
