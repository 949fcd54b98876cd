''' <summary>
''' The host's side: records messages and connections, and keeps the panels' transactions until
''' the test answers them from Device, one at a time.
''' </summary>
Public Class CTestHost
    Implements IAppEnvironment, ICommunication

    ''' <summary>
    ''' Returned by CurrentAction, so a test can change what the panels see as the current action at
    ''' any time.
    ''' </summary>
    Public Action As TCurrentAction = TCurrentAction.caf_Nothing
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Log As New List(Of String)
    Public ReadOnly Device As New Dictionary(Of String, String)
    ''' <summary>
    ''' Each entry is {items array, client, write flag}. Nothing is answered until Answer is called,
    ''' so a panel waits at each step and the test decides the order and the outcome.
    ''' </summary>
    Private ReadOnly m_Pending As New Queue(Of Object())

    Public ReadOnly Property AppPath() As String Implements IAppEnvironment.AppPath
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    Public ReadOnly Property CurrentAction() As TCurrentAction Implements IAppEnvironment.CurrentAction
        Get
            Return Action
        End Get
    End Property

    Public ReadOnly Property Language() As String Implements IAppEnvironment.Language
        Get
            Return "eng"
        End Get
    End Property

    ''' <summary>
    ''' Records only the text and returns OK whatever buttons were asked for, so tests check
    ''' messages by their order in Messages.
    ''' </summary>
    Public Function ShowMessage(ByVal astrText As String, ByVal astrCaption As String, ByVal aButtons As MessageBoxButtons, ByVal aIcon As MessageBoxIcon, ByVal aDefaultButton As MessageBoxDefaultButton) As DialogResult Implements IAppEnvironment.ShowMessage
        Messages.Add(astrText)
        Return DialogResult.OK
    End Function

    ''' <summary>
    ''' Logs the validate type's name, for example "open VALIDATE_TYPE_MANUAL", and always reports
    ''' success.
    ''' </summary>
    Public Function openConnection(ByVal aType As TValidateType) As Boolean Implements ICommunication.openConnection
        Log.Add("open " & aType.ToString())
        Return True
    End Function

    Public Sub closeConnection() Implements ICommunication.closeConnection
        Log.Add("close")
    End Sub

    ''' <summary>
    ''' Logs all item names joined by commas, for example "read OUT_VALUE,OUT_STATUS", then queues
    ''' the request with the write flag False.
    ''' </summary>
    Public Sub readFromDevice(ByVal aItems() As IFunctionArgument, ByVal aClient As IExternGUIControl) Implements ICommunication.readFromDevice
        Log.Add("read " & String.Join(",", Array.ConvertAll(aItems, Function(a) a.CommunicationItem)))
        m_Pending.Enqueue(New Object() {aItems, aClient, False})
    End Sub

    ''' <summary>
    ''' Only the first item is logged, but the whole array is queued, so Answer stores every item's
    ''' value.
    ''' </summary>
    Public Sub writeToDevice(ByVal aItems() As IFunctionArgument, ByVal aClient As IExternGUIControl) Implements ICommunication.writeToDevice
        Log.Add("write " & aItems(0).CommunicationItem & "=" & aItems(0).Value)
        m_Pending.Enqueue(New Object() {aItems, aClient, True})
    End Sub

    Public ReadOnly Property PendingCount() As Integer
        Get
            Return m_Pending.Count
        End Get
    End Property

    ''' <summary>
    ''' Answers the oldest transaction: a read takes the values from Device, a write stores them.
    ''' </summary>
    Public Sub Answer(Optional ByVal abError As Boolean = False)
        ' Dequeue throws if nothing is pending, so each Answer call must match one read or write
        ' the panel has made.
        Dim objRequest() As Object = m_Pending.Dequeue()
        Dim objItems() As IFunctionArgument = CType(objRequest(0), IFunctionArgument())
        ' On an error no value moves in either direction; the panel only learns of the failure
        ' through the transaction.
        If Not abError Then
            For Each objItem As IFunctionArgument In objItems
                ' A read looks up Device by item name and throws if the key was never set, so
                ' tests must seed every item a panel reads.
                If CBool(objRequest(2)) Then Device(objItem.CommunicationItem) = objItem.Value Else objItem.Value = Device(objItem.CommunicationItem)
            Next
        End If
        ' Called after the values are moved so the panel sees them. The panel may queue its next
        ' step during this call, which is why one user action needs several Answer calls.
        CType(objRequest(1), IExternGUIControl).CommunicationFinished(New CTransaction(abError))
    End Sub
End Class
