Option Strict On
Option Explicit On

Imports System.IO

''' <summary>
''' Interface for event notification and collaboration
''' </summary>
''' <remarks>
''' - Implementors of this interface are the GUI-components which interact with the user/operator
''' - The consumers of the interface are
'''     the DataServer since it wants to indicate important events
'''     the GUIManager since it wants to link the user interactions with an invokeId
'''     
''' 16.02.2014
''' - changed abstract layer to the upcomming multi container requirement 
'''   Interface GUIProxy_Interface is target to do communication as container internally 
'''   and GUI-Manager as well.
'''   1. Therefore move IGUIObserver methods to IGUIManager (Interface holding GuiManLib)
'''      IGUIObserver can be extended with a Release() for internal or external 
'''      CGUIObsoleteProxy objects to provide an easier unregistration process.
'''      (.NET + ActiveX)
'''   2. Change callbacks from container to client 
'''      from control specific method via IGuiObserver to generic method of IGUIObserver.GuiEvent
'''      Reason: save different method names for proxy of internal container implementation.
'''   3. Move methods to copy data to from the more internal IGUIAppEnvironment to IGUIManager/IGUIObserver
'''      IGUIManager interface goes differently to GUI-Control with different data maybe attributes 
''' </remarks>
''' <revision>
'''   27.09.2006
'''   new interface for remoting between GUI and Cui in DTM framework
'''   with methods for messages, variable modifications, action events etc.
''' </revision>
Public Interface IGUINotification
    ' use IGUIObserver insteed ! 
    '    notifications on parameter changed, group created and 
    '                     deviceddataset changed shall be done using the same CallBack method
    '     type distinction by invokeId or groupId


#Region "methods for gui components to invoke from container into the GUI component"

    ''' <summary>
    ''' called by the framework in order to display a message on the screen or to notify a problem
    ''' </summary>
    ''' <param name="aMethod">
    ''' calling method to provide separate information for user and debugger
    ''' </param>
    ''' <param name="aMsgText">message text displayed to the user (and to the developer as part of aMethod already))</param>
    ''' <param name="aTitle">the title of the MessageBox (or SMS etc.)</param>
    ''' <param name="aButtons">DialogButtons are optional Default OK. If only one text shall be displayed <br/>
    ''' and no response from the user is required nothing must be specified.  <br/>
    ''' The system implementation can overwrite this value depending on the context</param>
    ''' <param name="aIcon">DialogIcon is optional. Default value is Exclamation.<br/>
    ''' The system implementation can overwrite this value depending on the context</param>
    ''' <param name="aDefButton">aDefaultButton is optional. Default value is DefaultButton1. <br/>
    '''  The system implementation can overwrite this value depending on the context</param>
    ''' <param name="aHelpFile">
    ''' path and filename to access the offline help file  and provide a corresponding button if specified   
    ''' <br/>if unspecified the provider thinks, that the current help-system provides the Help
    ''' </param>
    ''' <param name="aHelpContext">
    ''' The key to the proper help page in the help file (if specified) 
    ''' </param>
    ''' <returns>the reaction of the user or OK</returns>
    ''' <remarks>In the framework implementation we just throw an exception including language texts</remarks>
    Function Message(ByVal aMethod As System.Reflection.MethodBase, _
                     ByVal aMsgText As String, _
                     Optional ByVal aTitle As String = Nothing, _
                     Optional ByVal aButtons As MessageBoxButtons = MessageBoxButtons.OK, _
                     Optional ByVal aIcon As MessageBoxIcon = MessageBoxIcon.Exclamation, _
                     Optional ByVal aDefButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, _
                     Optional ByVal aHelpFile As String = Nothing, _
                     Optional ByVal aHelpContext As String = Nothing) As DialogResult

    ''' <summary>
    ''' report an Exception and provide a user information message
    ''' </summary>
    ''' <param name="aException">the exception. It may be derived from exception but must include a header message
    ''' as self defined first property</param>
    ''' <param name="aMethod">
    ''' calling method to provide separate information for user and debugger
    ''' </param>
    ''' <remarks>In the framework implementation we may just throw an exception</remarks>
    Sub Exception(ByVal aException As Exception, _
                       ByVal aMethod As System.Reflection.MethodBase)

    ''' <summary>
    ''' trace on debug or release events if wanted and provides a user information message
    ''' </summary>
    ''' <param name="aMessage">the message including sufficient information as for example variable values and/or its path</param>
    ''' <param name="aMethod">
    ''' calling method to provide separate information for user and debugger
    ''' </param>
    Sub Trace(ByVal aMessage As String, _
                       ByVal aMethod As System.Reflection.MethodBase, _
                       Optional ByVal aSeverity As MIDETRA.DTM.Global.Tracing.ITracer.RTSeverity = Global.MIDETRA.DTM.Global.Tracing.ITracer.RTSeverity.Info)

#End Region


#Region "Common interface for the Framework"
    ''' <summary>
    ''' pass in a list of keys. Returns the corresponding
    ''' translated list of strings.
    ''' </summary>
    ''' <param name="aDictionary">The dictionary returned strings are fetched from.</param>
    ''' <param name="aKeys">
    ''' Array containing the keys contained in the current dictionary.
    ''' Leaving the
    ''' string empty or null returns all keys.
    ''' </param>
    ''' <returns>
    ''' Array containing the translated keys. The order is the same as in the
    ''' given array.
    ''' </returns>
    ''' <remarks>Sister functions must access implementations with datasources</remarks>
    Function GetDictionaryTexts(ByVal aDictionary As String, ByVal aKeys() As String) As String()


    ''' <summary>
    '''     ' remember to convert the value and do a validity check 'and InstanceDataSetState = Initial
    ''' Edit  a single or multiple value(s) if the value has changed and validity checks succeeded<br/>
    ''' for an item or its subitems in the parameter-list
    ''' </summary>
    ''' <param name="aParameter">Entry from the parameter list of a parameter or its subitems</param>
    ''' <param name="aValue">new value to be edited if it's modified<br/>
    ''' The format depends on aParameter.Style: 
    ''' <list type="bullet">
    '''     <item>String for Style List (Index)</item>
    '''     <item>ULong  for Style BitList (BitState array)</item>
    '''     <item>Boolean for Style Check (bitState) or Button (Trigger)</item>
    ''' </list>
    ''' </param>
    Sub EditParameter(ByVal aParameter As Remoting.IGUIParameter, ByVal aValue As String)

    ''' <summary>
    ''' Counterpart of IGUIMirror.DoParameterAction without an invoke id. Returns True on
    ''' success.
    ''' </summary>
    Function DoParameterAction(ByVal aParameter As Remoting.IGUIParameter) As Boolean
    ''' <summary>
    ''' Unlike IGUIParameter.DoPreEdit, no client id is passed; only the parameter is given.
    ''' </summary>
    Function DoPreEdit(ByVal aParameter As Remoting.IGUIParameter) As Boolean

    'extend container into interface
    ''' <summary>
    ''' create an external control based on the host internal GuiControl
    ''' </summary>
    ''' <param name="aIExternalControl">host internal control object that implements the external control
    ''' specific methods besides those of the IGUIDataExternal</param>
    ''' <returns>control adapter that can be transfered to the methods to register resp. 
    ''' deregister a Gui-manager observer or a data-server observer i.e. acts as reference 
    ''' id for Gui-Manager and Data-server internally</returns>
    ''' <remarks>For the internal (.Net) version we don't need specific objects for Gui-Manager 
    ''' or Data-server references 
    ''' since we use Alaias Names to describe how a specific interface shall be accessed!</remarks>
    Function CreateExternalControl(ByVal aIExternalControl As Remoting.IGUIExternalControl) As IGUIDataControl

#End Region
End Interface
