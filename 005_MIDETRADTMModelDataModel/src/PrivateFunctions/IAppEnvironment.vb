Option Strict On
Option Explicit On

Namespace Global.MIDETRA.DTM.PrivateFunctions

    ''' <summary>
    ''' What the host is doing when it calls a private function.
    ''' </summary>
    Public Enum TCurrentAction
        caf_Nothing = 0
        ''' <summary>The view is being filled with values read from the device.</summary>
        caf_SetViewFromDevice
    End Enum

    ''' <summary>
    ''' How a connection to the device is validated when it is opened.
    ''' </summary>
    Public Enum TValidateType
        ''' <summary>Opened on the user's demand; no data is copied.</summary>
        VALIDATE_TYPE_MANUAL = 0
        ''' <summary>Opened to copy device data into the host's data set.</summary>
        DEVICE_TO_RAM
    End Enum

    ''' <summary>
    ''' The host's environment handed to every private function and panel.
    ''' </summary>
    Public Interface IAppEnvironment
        ''' <summary>Language of the texts, as the dictionaries name it (e.g. "eng").</summary>
        ReadOnly Property Language() As String
        ''' <summary>What the host is doing at the moment of the call.</summary>
        ReadOnly Property CurrentAction() As TCurrentAction
        ''' <summary>Folder that holds the plug-in's data (XMLData, Dictionary).</summary>
        ReadOnly Property AppPath() As String
        ''' <summary>Shows a message to the user and returns the user's answer.</summary>
        Function ShowMessage(ByVal astrText As String, ByVal astrCaption As String, ByVal aButtons As MessageBoxButtons, _
                             ByVal aIcon As MessageBoxIcon, ByVal aDefaultButton As MessageBoxDefaultButton) As DialogResult
    End Interface

    ''' <summary>
    ''' The host's link to the device, used by a panel for its transactions. The environment handed
    ''' to a panel implements it where the host can reach a device. Every transaction is answered
    ''' later, once, through IExternGUIControl.CommunicationFinished of the requesting panel.
    ''' </summary>
    Public Interface ICommunication
        ''' <summary>Returns True when the connection is open.</summary>
        Function openConnection(ByVal aType As TValidateType) As Boolean
        Sub closeConnection()
        ''' <summary>Reads the arguments' communication items from the device into their values.</summary>
        Sub readFromDevice(ByVal aItems() As IFunctionArgument, ByVal aClient As IExternGUIControl)
        ''' <summary>Writes the arguments' values to their communication items in the device.</summary>
        Sub writeToDevice(ByVal aItems() As IFunctionArgument, ByVal aClient As IExternGUIControl)
    End Interface

    ''' <summary>
    ''' The answer to one transaction: whether it failed.
    ''' </summary>
    Public Interface ICommunicationItemEventArgs
        ReadOnly Property ErrorOccured() As Boolean
    End Interface

End Namespace
