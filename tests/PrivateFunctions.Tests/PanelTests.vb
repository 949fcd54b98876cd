Imports PrFunc_ff45dd02
Imports PrFunc_ff45dd02.GeneralUse
Imports JALDETO.GUI.Controls

''' <summary>
''' The parameter protection and measurement panels against the test host.
''' </summary>
Public Class PanelTests

    ''' <summary>
    ''' xUnit makes a new instance for each Fact, so every test starts with an empty host and fresh
    ''' arguments.
    ''' </summary>
    Private m_Host As New CTestHost
    ''' <summary>
    ''' The second string is the item name that the host logs and uses as its Device key.
    ''' </summary>
    Private m_Access As New CHostArgument("0", "ACCESS_PROTECTION")
    Private m_WriteLock As New CHostArgument("1", "WRITE_LOCK")
    Private m_Password As New CHostArgument("0", "SERVICE_PASSWORD")

    ''' <summary>
    ''' Seeds the access word, builds the panel with the given mode, and answers its opening read.
    ''' Clearing the log then leaves only the traffic the test itself causes.
    ''' </summary>
    Private Function Protection(ByVal anMode As Integer, ByVal astrDeviceAccess As String) As CFFParameterProtection
        m_Host.Device("ACCESS_PROTECTION") = astrDeviceAccess
        Dim objPanel As CFFParameterProtection = CType(CFunctionCalls.ParameterProtection(CFunctionCallsTests.Args( _
            anMode, m_Access, "BITS_AccessProtection", m_WriteLock, "CBOX_WriteLocking", m_Password), m_Host), CFFParameterProtection)
        m_Host.Answer()
        m_Host.Log.Clear()
        Return objPanel
    End Function

    <Fact()> _
    Public Sub ParameterProtection_FillsBitGridFromTableAndDevice()
        ' &HA0 is 160, that is 128 + 32. Later steps show that bit 128 is the write-locking row
        ' and bit 32 the service-password row, so both rows are checked.
        Dim objPanel As CFFParameterProtection = Protection(0, CStr(&HA0))
        Assert.Equal("Write locking active", objPanel.FG_Acc(0, 0))
        Assert.Equal("Service password active", objPanel.FG_Acc(1, 0))
        Assert.Equal(2, objPanel.FG_Acc.Rows.Count)
        Assert.Equal(True, objPanel.FG_Acc(0, 1))
        Assert.Equal(True, objPanel.FG_Acc(1, 1))
        Assert.Equal("Not locked", objPanel.prmWriteLocking.Proc)
        Assert.True(objPanel.pnlWriteLocking.Enabled)
        ' Mode 0 hides the password panel; mode 1 shows it.
        Assert.False(objPanel.pnlServicePassword.Visible)
    End Sub

    <Fact()> _
    Public Sub WriteLocking_ReadsWritesReadsBackAndReportsTheChange()
        ' A click runs read, write, and read-back, with one Answer per step. The panel stays
        ' disabled until the last step finishes.
        Dim objPanel As CFFParameterProtection = Protection(0, "0")
        Dim nUpdates As Integer = 0
        AddHandler objPanel.UpdateDataFromExternalControl, Sub(c) nUpdates += 1
        objPanel.prmWriteLocking.IntValue = 2
        objPanel.btnWriteLocking.PerformClick()
        Assert.False(objPanel.pnlWriteLocking.Enabled)
        m_Host.Answer()
        m_Host.Answer()
        ' The lock bit is set just before the read-back, so the change from 0 to 128 produces one
        ' message and one update event.
        m_Host.Device("ACCESS_PROTECTION") = "128"
        m_Host.Answer()
        Assert.Equal({"read ACCESS_PROTECTION", "write WRITE_LOCK=2", "read ACCESS_PROTECTION"}, m_Host.Log)
        Assert.Equal("Write locking is now active.", Assert.Single(m_Host.Messages))
        Assert.Equal(True, objPanel.FG_Acc(0, 1))
        Assert.True(objPanel.pnlWriteLocking.Enabled)
        Assert.Equal(1, nUpdates)

        ' a write that changes nothing reports nothing; a failed step ends the sequence
        objPanel.btnWriteLocking.PerformClick()
        m_Host.Answer()
        m_Host.Answer()
        m_Host.Answer()
        Assert.Single(m_Host.Messages)
        objPanel.btnWriteLocking.PerformClick()
        ' Failing the first read ends the sequence: nothing more is queued, the connection is
        ' closed, and the panel is enabled again.
        m_Host.Answer(True)
        Assert.Equal(0, m_Host.PendingCount)
        Assert.Contains("close", m_Host.Log)
        Assert.True(objPanel.pnlWriteLocking.Enabled)
    End Sub

    <Fact()> _
    Public Sub ServicePassword_StopsWhenWriteLockedElseWritesIt()
        ' A value of 128 means the device is write-locked before the password is tried.
        Dim objPanel As CFFParameterProtection = Protection(1, "128")
        Assert.True(objPanel.pnlServicePassword.Visible)
        objPanel.tbx_ServicePasword.Text = "4711"
        objPanel.btnPassword.PerformClick()
        ' The entry is cleared as soon as the button is clicked.
        Assert.Equal("", objPanel.tbx_ServicePasword.Text)
        ' The read finds the lock bit, so no write is queued and a message is shown instead.
        m_Host.Answer()
        Assert.Equal(0, m_Host.PendingCount)
        Assert.Equal("The device is write-locked: no parameter can be written.", Assert.Single(m_Host.Messages))
        Assert.True(objPanel.pnlServicePassword.Enabled)
        ' an empty entry writes nothing and asks for a correction
        objPanel.btnPassword.PerformClick()
        Assert.Equal(0, m_Host.PendingCount)
        Assert.Equal("Please correct the parameters.", m_Host.Messages(1))
        Assert.True(objPanel.pnlServicePassword.Enabled)

        ' With the lock cleared, the read lets the write go ahead. Setting bit 32 before the
        ' read-back makes the panel report the change as its third message.
        m_Host.Device("ACCESS_PROTECTION") = "0"
        objPanel.tbx_ServicePasword.Text = "4711"
        objPanel.btnPassword.PerformClick()
        m_Host.Answer()
        Assert.Contains("write SERVICE_PASSWORD=4711", m_Host.Log)
        m_Host.Answer()
        m_Host.Device("ACCESS_PROTECTION") = "32"
        m_Host.Answer()
        Assert.Equal("The service password protection is now active.", m_Host.Messages(2))
        ' The password is written only to the device; the host argument keeps its starting value.
        Assert.Equal(0, m_Password.IntValue)
    End Sub

    Private Function Measurement() As CFFMeasurement
        ' Each "name=value" pair is split at "=" into a Device key and value, covering every item
        ' the panel reads.
        For Each strItem As String In {"OUT_VALUE=12.5", "OUT_STATUS=128", "OUT_UNIT=1349", "RANGE_LOW=0", "RANGE_HIGH=40"}
            m_Host.Device(strItem.Split("="c)(0)) = strItem.Split("="c)(1)
        Next
        ' Arguments: unit table, status list, value, status, range high, range low, unit. The
        ' panel reads them in a different order, shown by the log below.
        Return CType(CFunctionCalls.ViewMeasurement(CFunctionCallsTests.Args("UNIT_TABLE", "CBOX_ValueStatus", New CHostArgument("0", "OUT_VALUE"), _
            New CHostArgument("0", "OUT_STATUS"), New CHostArgument("0", "RANGE_HIGH"), New CHostArgument("0", "RANGE_LOW"), New CHostArgument("0", "OUT_UNIT")), m_Host), CFFMeasurement)
    End Function

    <Fact()> _
    Public Sub ViewMeasurement_ShowsValueStatusAndUnitFromDevice()
        Dim objPanel As CFFMeasurement = Measurement()
        ' Creating the panel queues a single read of all five items.
        Assert.Equal({"read OUT_VALUE,OUT_STATUS,OUT_UNIT,RANGE_LOW,RANGE_HIGH"}, m_Host.Log)
        m_Host.Answer()
        Assert.Equal(12.5, objPanel.pcOutVal.DblValue)
        ' Unit code 1349 is turned into its name through UNIT_TABLE, and status 128 through the
        ' CBOX_ValueStatus list.
        Assert.Equal("m3/h", objPanel.pcOutVal.Unit)
        Assert.Equal("Good (non-cascade)", objPanel.cpOutStatus.Proc)
        ' The bar's scale maximum comes from RANGE_HIGH (40), and its value from OUT_VALUE.
        Assert.Equal(40.0, objPanel.ValueBar.ScaleMax)
        Assert.Equal(12.5, objPanel.ValueBar.Value)
        Assert.Equal(0, m_Host.PendingCount)

        ' with the ranges left out, the unit is the fifth argument
        Dim objPlain As CFFMeasurement = CType(CFunctionCalls.ViewMeasurement(CFunctionCallsTests.Args("UNIT_TABLE", "CBOX_ValueStatus", _
            New CHostArgument("0", "OUT_VALUE"), New CHostArgument("0", "OUT_STATUS"), New CHostArgument("0", "OUT_UNIT")), m_Host), CFFMeasurement)
        m_Host.Answer()
        Assert.Equal("m3/h", objPlain.pcOutVal.Unit)

        ' a status or unit the lists lack
        m_Host.Device("OUT_STATUS") = "28"
        m_Host.Device("OUT_UNIT") = "9999"
        ' Checking the box starts a cyclic read. Status 28 and unit 9999 are not in the lists, so
        ' their raw numbers are shown.
        objPanel.cbxCyclicUpdate.Checked = True
        m_Host.Answer()
        Assert.Equal("28", objPanel.cpOutStatus.Proc)
        Assert.Equal("9999", objPanel.pcOutVal.Unit)
    End Sub

    <Fact()> _
    Public Sub CyclicReading_ContinuesUntilUncheckedOrAnError()
        Dim objPanel As CFFMeasurement = Measurement()
        m_Host.Answer()
        objPanel.cbxCyclicUpdate.Checked = True
        ' Cyclic reading opens a manual connection before its first read.
        Assert.Contains("open VALIDATE_TYPE_MANUAL", m_Host.Log)
        For i As Integer = 1 To 3
            m_Host.Device("OUT_VALUE") = CStr(i)
            m_Host.Answer()
            Assert.Equal(CDbl(i), objPanel.pcOutVal.DblValue)
            ' Each answered read queues the next one, so exactly one read stays pending while the
            ' box is checked.
            Assert.Equal(1, m_Host.PendingCount)
        Next
        objPanel.cbxCyclicUpdate.Checked = False
        ' The read still pending after unchecking is answered, and then no new one is queued and
        ' the connection is closed.
        m_Host.Answer()
        Assert.Equal(0, m_Host.PendingCount)
        Assert.Equal("close", m_Host.Log(m_Host.Log.Count - 1))

        objPanel.cbxCyclicUpdate.Checked = True
        ' A failed cyclic read unchecks the box itself and closes the connection.
        m_Host.Answer(True)
        Assert.False(objPanel.cbxCyclicUpdate.Checked)
        Assert.Equal(0, m_Host.PendingCount)
        Assert.Equal("close", m_Host.Log(m_Host.Log.Count - 1))
    End Sub

End Class
