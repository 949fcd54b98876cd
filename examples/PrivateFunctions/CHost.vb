' Example host for plug-in 006: the host's environment and communication, its own arguments and a field device stand-in.
Imports System.Globalization
Imports MIDETRA.DTM.Model.DataModel

''' <summary>
''' The host's own argument, for a value that a function or panel writes back or that the device
''' fills: its value as text, its communication item and its default value.
''' </summary>
Public Class CHostArgument
    Inherits CValueArgument

    ''' <summary>
    ''' The value is kept only as text; the numeric properties below parse and format it with the
    ''' invariant culture, so "12.5" reads as 12.5 whatever the thread's culture is.
    ''' </summary>
    Private m_strValue As String
    Private m_strCommItem As String
    Private m_strDefault As String
    Private m_TreeItemFlags As TTreeItemFlags

    ''' <summary>
    ''' Only the value is required; the communication item and default stay empty for arguments that
    ''' never reach the device.
    ''' </summary>
    Public Sub New(ByVal astrValue As String, Optional ByVal astrCommItem As String = "", Optional ByVal astrDefault As String = "")
        m_strValue = astrValue
        m_strCommItem = astrCommItem
        m_strDefault = astrDefault
    End Sub

    Public Overrides ReadOnly Property CommunicationItem() As String
        Get
            Return m_strCommItem
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultValue() As String
        Get
            Return m_strDefault
        End Get
    End Property

    Public Overrides Property Value() As String
        Get
            Return m_strValue
        End Get
        Set(ByVal astrValue As String)
            m_strValue = astrValue
        End Set
    End Property

    Public Overrides Property DoubleValue() As Double
        Get
            Dim fValue As Double = 0
            ' The result of TryParse is ignored: unparsable or empty text leaves fValue at 0, so
            ' the getter never throws.
            Double.TryParse(m_strValue, NumberStyles.Float, CultureInfo.InvariantCulture, fValue)
            Return fValue
        End Get
        Set(ByVal afValue As Double)
            m_strValue = afValue.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Overrides Property IntValue() As Integer
        Get
            ' CInt rounds to the nearest integer with ties to even: "42.75" gives 43, "2.5" gives
            ' 2, and unparsable text gives 0 through DoubleValue.
            Return CInt(DoubleValue)
        End Get
        Set(ByVal anValue As Integer)
            m_strValue = anValue.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Overrides Property TreeItemFlags() As TTreeItemFlags
        Get
            Return m_TreeItemFlags
        End Get
        Set(ByVal aFlags As TTreeItemFlags)
            m_TreeItemFlags = aFlags
        End Set
    End Property

End Class

''' <summary>
''' Stand-in for a field device: its items by name, as text. Writing WRITE_LOCK (1 unlocked,
''' 2 locked) sets bit 7 of ACCESS_PROTECTION, writing SERVICE_PASSWORD (0 none) sets bit 5; each
''' read of OUT_VALUE gives the next value of a slow wave.
''' </summary>
Public Class CDevice
    ''' <summary>
    ''' Item names map to their texts; a name missing here makes Read and Write return False, and
    ''' the host's timer turns that into an error for the whole transaction.
    ''' </summary>
    Public ReadOnly Items As New Dictionary(Of String, String)
    ''' <summary>
    ''' Counts only reads of OUT_VALUE and sets the phase of its wave.
    ''' </summary>
    Private m_nReads As Integer = 0

    Public Function Read(ByVal astrItem As String, ByRef astrValue As String) As Boolean
        If Not Items.ContainsKey(astrItem) Then Return False
        If astrItem = "OUT_VALUE" Then
            m_nReads += 1
            ' 20 + 15·sin(n/4) stays between 5 and 35; the first read (n = 1) gives about 23.71,
            ' and every read advances the wave.
            Items(astrItem) = (20 + 15 * Math.Sin(m_nReads / 4.0)).ToString(CultureInfo.InvariantCulture)
        End If
        astrValue = Items(astrItem)
        Return True
    End Function

    Public Function Write(ByVal astrItem As String, ByVal astrValue As String) As Boolean
        ' Unknown names are refused before anything changes, so ACCESS_PROTECTION is not touched
        ' either.
        If Not Items.ContainsKey(astrItem) Then Return False
        Items(astrItem) = astrValue
        ' Every write re-reads ACCESS_PROTECTION, so that item must exist first or the dictionary
        ' lookup throws; writing ACCESS_PROTECTION itself stores the new text and then rewrites it
        ' as the parsed integer.
        Dim nAccess As Integer = Integer.Parse(Items("ACCESS_PROTECTION"))
        ' Example: access "0", then WRITE_LOCK "2" gives 128, then SERVICE_PASSWORD "1234" gives
        ' 160; any WRITE_LOCK text other than "2" clears bit 128 again, leaving 32.
        If astrItem = "WRITE_LOCK" Then nAccess = SetBit(nAccess, 128, astrValue = "2")
        If astrItem = "SERVICE_PASSWORD" Then nAccess = SetBit(nAccess, 32, astrValue <> "0")
        Items("ACCESS_PROTECTION") = nAccess.ToString()
        Return True
    End Function

    ''' <summary>
    ''' Sets or clears just the bits of anBit: 160 with bit 128 cleared is 160 And Not 128 = 32.
    ''' </summary>
    Private Shared Function SetBit(ByVal anValue As Integer, ByVal anBit As Integer, ByVal abSet As Boolean) As Integer
        If abSet Then Return anValue Or anBit
        Return anValue And Not anBit
    End Function
End Class

''' <summary>
''' The answer to one transaction.
''' </summary>
Public Class CTransaction
    Implements ICommunicationItemEventArgs

    ''' <summary>
    ''' True when at least one item of the request could not be read or written.
    ''' </summary>
    Private m_bError As Boolean

    Public Sub New(ByVal abError As Boolean)
        m_bError = abError
    End Sub

    Public ReadOnly Property ErrorOccured() As Boolean Implements ICommunicationItemEventArgs.ErrorOccured
        Get
            Return m_bError
        End Get
    End Property
End Class

''' <summary>
''' The host's environment: English texts, messages printed (and shown once the window is up),
''' and a communication that carries the panels' transactions to the device stand-in, one at
''' each tick of a timer, as a real channel answers later.
''' </summary>
Public Class CHostEnvironment
    Implements IAppEnvironment, ICommunication

    Public ReadOnly Device As New CDevice
    ''' <summary>
    ''' Stays False during the printed checks, so messages never block there and ShowMessage answers
    ''' OK.
    ''' </summary>
    Public ShowMessageBoxes As Boolean = False
    Public Action As TCurrentAction = TCurrentAction.caf_Nothing
    Private m_strAppPath As String
    ''' <summary>
    ''' Each entry is {items, client, True for a write}; the queue answers requests in the order
    ''' they were made.
    ''' </summary>
    Private m_Pending As New Queue(Of Object())
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread only while a message loop runs, so queued
    ''' transactions are answered only once Application.Run is going, one every 150 ms.
    ''' </summary>
    Private WithEvents m_Timer As New Timer With {.Interval = 150}

    Public Sub New(ByVal astrAppPath As String)
        m_strAppPath = astrAppPath
    End Sub

    Public ReadOnly Property AppPath() As String Implements IAppEnvironment.AppPath
        Get
            Return m_strAppPath
        End Get
    End Property

    Public ReadOnly Property CurrentAction() As TCurrentAction Implements IAppEnvironment.CurrentAction
        Get
            Return Action
        End Get
    End Property

    Public ReadOnly Property Language() As String Implements IAppEnvironment.Language
        Get
            ' A three-letter code, the same form that CDictionaryDesc.LCIDToThreeLetterISO
            ' returns.
            Return "eng"
        End Get
    End Property

    Public Function ShowMessage(ByVal astrText As String, ByVal astrCaption As String, ByVal aButtons As MessageBoxButtons, ByVal aIcon As MessageBoxIcon, ByVal aDefaultButton As MessageBoxDefaultButton) As DialogResult Implements IAppEnvironment.ShowMessage
        Console.WriteLine("  message [{0}] {1}", astrCaption, astrText.Replace(vbNewLine, " "))
        ' Without message boxes every question counts as answered with OK.
        If Not ShowMessageBoxes Then Return DialogResult.OK
        Return MessageBox.Show(astrText, astrCaption, aButtons, aIcon, aDefaultButton)
    End Function

    ''' <summary>
    ''' There is no real channel, so opening always succeeds.
    ''' </summary>
    Public Function openConnection(ByVal aType As TValidateType) As Boolean Implements ICommunication.openConnection
        Console.WriteLine("  device: connection opened ({0})", aType)
        Return True
    End Function

    Public Sub closeConnection() Implements ICommunication.closeConnection
        Console.WriteLine("  device: connection closed")
    End Sub

    Public Sub readFromDevice(ByVal aItems() As IFunctionArgument, ByVal aClient As IExternGUIControl) Implements ICommunication.readFromDevice
        ' Returns at once; the client gets its answer later, through CommunicationFinished from
        ' Timer_Tick.
        m_Pending.Enqueue(New Object() {aItems, aClient, False})
        m_Timer.Start()
    End Sub

    Public Sub writeToDevice(ByVal aItems() As IFunctionArgument, ByVal aClient As IExternGUIControl) Implements ICommunication.writeToDevice
        m_Pending.Enqueue(New Object() {aItems, aClient, True})
        m_Timer.Start()
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        ' The tick after the last request finds the queue empty and stops the timer; the next
        ' request starts it again.
        If m_Pending.Count = 0 Then
            m_Timer.Stop()
            Exit Sub
        End If
        Dim objRequest() As Object = m_Pending.Dequeue()
        Dim objItems() As IFunctionArgument = CType(objRequest(0), IFunctionArgument())
        Dim bWrite As Boolean = CBool(objRequest(2))
        Dim bError As Boolean = False
        ' All items are processed even after a failure; bError only ever turns from False to True.
        For Each objItem As IFunctionArgument In objItems
            ' Read overwrites this copy only on success, so a failed read leaves the argument's
            ' value as it was.
            Dim strValue As String = objItem.Value
            If bWrite Then
                Console.WriteLine("  device: {0} := {1}", objItem.CommunicationItem, strValue)
                bError = bError Or Not Device.Write(objItem.CommunicationItem, strValue)
            ElseIf Device.Read(objItem.CommunicationItem, strValue) Then
                objItem.Value = strValue
            Else
                bError = True
            End If
        Next
        ' The client is told once per request, with an error if any of its items failed.
        CType(objRequest(1), IExternGUIControl).CommunicationFinished(New CTransaction(bError))
    End Sub

End Class
