Option Strict On
Option Explicit On

Imports System
Imports System.Collections
Imports System.ComponentModel


Namespace Remoting

#Region "dataserver, mirror and gui son classes"

    ''' <summary>
    ''' Dataserver interface via Remoting
    ''' </summary>
    ''' <revision>20080219 removed IToolTipProvider<see cref="System.ComponentModel.IToolTipProvider"></see></revision>
    ''' <revision>20080220 Remove GetDetailedToolTip</revision>
    Public Interface IGUIDataServer


        ''' <summary>
        ''' return the information about Client in process or remote
        ''' </summary>
        ''' <value>true for interfaces from ActiveX plugin clients in assembly</value>
        ReadOnly Property IsRemote() As Boolean

        ''' <summary>
        ''' call by a GUI that opens specialized subcontrols that are not principally supported 
        ''' by its main GUI to open and return a subserver interface to communicate with it and
        ''' to avoid to create it twice
        ''' </summary>
        ''' <param name="astrFunction">indicates the subserver to be provided</param>
        ''' <returns>the server interface to the function e.g. the GuiProxy in the GUIContainer</returns>
        ''' <remarks>02.05.2007</remarks>
        Function StartSubServer(ByVal astrFunction As String) As IGUIDataServer

        ''' <summary>
        ''' Register Observer to Interface
        ''' </summary>
        ''' <param name="aGuiObserver">Observer</param>
        Function RegisterGuiObserver(ByVal anContext As IGUIObserver.eControlingContext, _
                                     ByVal aGuiObserver As IGUIObserver) As Boolean

        ''' <summary>
        ''' Deregister Observer from Interface
        ''' </summary>
        ''' <param name="aGuiObserver">Observer</param>
        Function DeregisterGuiObserver(ByVal anContext As IGUIObserver.eControlingContext, _
                                       ByVal aGuiObserver As IGUIObserver) As Boolean

        ''' <summary>
        ''' Count of registered gui observers
        ''' </summary>
        ReadOnly Property RegisteredGuiCount() As Integer


        ''' <summary>
        ''' Access mirror interface
        ''' </summary>
        ''' <value>reference to mirror</value>
        ReadOnly Property Mirror() As IGUIMirror

        ''' <summary>
        ''' return language text from the application dictionary of the guis according to 
        ''' the translated key strings in the  metadata definition and provided by the server.
        ''' </summary>
        ''' <param name="astrKey">translatable metadata string to be translated as language text</param>
        ''' <returns>language text corresponding to the given key</returns>
        Function GetLanguageText(ByVal astrKey As String) As String

        ''' <summary>
        ''' return multiple language texts from the application dictionary of the guis according to 
        ''' the given translated key strings in the  metadata definition.
        ''' </summary>
        ''' <param name="astrDictionary">Dictionary that contains the keys to be translated.
        ''' (It is usually one of the plugin names.)</param>
        ''' <param name="astrKeys">Translatable metadata string to be translated as language text.
        ''' (key surrounded by "{}").</param>
        ''' <returns>Language text corresponding to the given keys in the same order.</returns>
        Function GetDictionaryTexts(ByVal astrDictionary As String, ByVal astrKeys() As String) As String()

        ''' <summary>
        ''' Get collection of table entries
        ''' </summary>
        ''' <param name="astrTableName">table name</param>
        ''' <returns>collection of attributes in the table</returns>
        Function GetTableEntries(ByVal astrTableName As String) As Collections.Hashtable

        ''' <summary>
        ''' Get collection of table entries
        ''' </summary>
        ''' <returns>collection of menu entries</returns>
        Function GetMainTableEntries() As Collections.Hashtable

        ''' <summary>
        ''' Get collection of table entries
        ''' </summary>
        ''' <returns>collection of menu entries</returns>
        Function GetHelpMenuEntries() As Collections.Hashtable


        ''' <summary>
        ''' Holds the parameter and value image lists as Hashtables, plus the ShowInvisibleParameter
        ''' switch.
        ''' </summary>
        ReadOnly Property ApplicationData() As IGUIApplicationArea

        ''' <summary>
        ''' Read-only identification lines and image paths. IGUIIdentification carries the settable,
        ''' labelled variant.
        ''' </summary>
        ReadOnly Property IdentificationData() As IGUIIdentificationData


        ''' <summary>
        ''' Check data source
        ''' </summary>
        ''' <returns>True if the datasource is from the device</returns>
        Function IsDeviceDataSource() As Boolean


        ''' <summary>
        ''' LockData and UnlockData take a client function id, and unlocking should use the same id
        ''' as the lock.
        ''' </summary>
        ReadOnly Property DataState() As IGUIDataState

        ''' <summary>
        ''' A raw Integer rather than one of the state enums.
        ''' </summary>
        ReadOnly Property DeviceState() As Integer

        ''' <summary>
        ''' Elsewhere function call strings follow "MLFP::&lt;FunctionId&gt;". The returned object
        ''' exposes the id as an Integer.
        ''' </summary>
        Function GetFunctionCall(ByVal astrFunctionCall As String) As IGUIFunctionCall


        ''' <summary>
        ''' Reports the connection state, whether communication is in progress, and a settable
        ''' Disturbed flag.
        ''' </summary>
        ReadOnly Property Communicator() As IGUICommunicator


        ''' <summary>
        ''' A datamodel modified in a function shall be identified and saved to the dataset
        ''' that is a setting for the actual navigation tree configuration performance
        ''' </summary>
        ''' <param name="astrFuncId">identifies the required function for its datamodel</param>
        ''' <returns>True if datamodel is available</returns>
        Function SetDataSetModified(ByVal astrFuncId As String) As Boolean

        ''' <summary>
        ''' call by a GUI to indicate that it assumes to better terminate the Window
        ''' Calling for user dialogs (maybe from logic{Live-view}) then are following
        '''      - Close application
        '''      - Configure-start
        '''      - GET
        '''      - PUT
        '''      - Logout
        '''      - User level down 
        ''' </summary>
        ''' <param name="astrInvokeId">id of the GUI requesting the Termination</param>
        ''' <returns>If false the application must return to the
        ''' Gui-Manager UnlockUserResp without Terminating the GUI</returns>
        Function OnTerminateGUI(ByVal abIsDeviceDataSource As Boolean, ByVal astrInvokeId As String) As Boolean

        ''' <summary>
        ''' indicate to the server, that a Save must be done
        ''' </summary>
        ''' <returns>true if OK</returns>
        ''' <remarks>12.03.2013</remarks>
        Function DoSaveRequest() As Boolean

        ''' <summary>
        ''' checks whether close succeeded.
        ''' If not then parameter edited in the activex-control are still with parameter lock.
        ''' </summary>
        ''' <param name="astrInvokeId">the activex InvokeId.</param>
        ''' <returns>true if the activex control can be closed without loosing modified parameters.</returns>
        Function CloseActiveXControlRequest(ByVal astrInvokeId As String) As Boolean

    End Interface

    ''' <summary>
    ''' Manger information interface for Data-server access
    ''' </summary>
    Public Interface IGUIDataState

        ''' <summary>
        ''' Get Instance DataSet state
        ''' </summary>
        ''' <value>Instance DataSet state</value>
        ReadOnly Property InstanceDataSetState() As Remoting.InstanceDataSetStates

        ''' <summary>
        ''' Get data source
        ''' </summary>
        ''' <value>Data source</value>
        ReadOnly Property DataSourceState() As Remoting.DataSourceStates


        ''' <summary>
        ''' Check if data is locked by a foreign function
        ''' </summary>
        ''' <returns>data is locked by a foreign function true/false</returns>
        ReadOnly Property IsForeignLocked() As Boolean

        ''' <summary>
        ''' Lock data
        ''' </summary>
        ''' <param name="aClientFunctionId">Function Id of client function</param>
        ''' <returns>Operation success</returns>
        Function LockData(ByVal aClientFunctionId As String) As Boolean

        ''' <summary>
        ''' Unlock data
        ''' </summary>
        ''' <param name="aClientFunctionId">Function Id of client function</param>
        ''' <returns>Operation success</returns>
        Function UnlockData(ByVal aClientFunctionId As String) As Boolean

    End Interface

#End Region

End Namespace
