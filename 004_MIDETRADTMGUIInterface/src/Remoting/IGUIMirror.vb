Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' Interface from Device-Server to GUI
    ''' const message texts into their respective interface to avoid changes at two locations
    ''' </summary>
    ''' <revision>
    '''   20080211 add comments<br/>
    '''   07.11.2007 const message texts into their respective interface to avoid changes at two locations
    '''   17.04.2007 change CommunicationState to DataSourceState<br/>
    '''   13.12.2006 Check of source
    '''   10.11.2006 Add method ValidModifiedNode
    '''   26.10.2006 Restructuring of Node access (don't forget to make changes in class DtmMirrorNode)
    ''' </revision>
    Public Interface IGUIMirror

#Region "literals for function groups and invocations"

        ''' <summary>
        ''' stop recording functions with the given InvokeId
        ''' </summary>
        ''' <param name="astrInvokeId">InvokeId of the requestor</param>
        ''' <remarks>20080211</remarks>
        Sub StopRecording(ByVal astrInvokeId As String)


        ''' <summary>
        ''' restore the current  (not in function recorded) commands
        ''' </summary>
        ''' <param name="astrInvokeId">InvokeId of the requestor</param>
        ''' <remarks>20080211</remarks>
        Sub RestoreRecorded(ByVal astrInvokeId As String)


        ''' <summary>
        ''' Get the navigation node of a group
        ''' </summary>
        ''' <param name="aStrGroupId">group identifier</param>
        ''' <returns>node object</returns>
        ''' <remarks>21.12.2006</remarks>
        Function GetGroup(ByVal aStrGroupId As String) As IGUINavigationNode


        ''' <summary>
        ''' return the root navigation node of a function
        ''' </summary>
        ''' <param name="aStrFuncId">function id</param>
        ''' <returns>root group node object</returns>
        ''' <remarks>20070125</remarks>
        Function GetRootGroupOfFunction(ByVal aStrFuncId As String) As IGUINavigationNode
#End Region

#Region "properties independent of the current navigation group and parameters"

        ''' <summary>
        ''' Get current user role
        ''' </summary>
        ''' <value>02.10.2009</value>
        ReadOnly Property UserRole() As UserRoleStates

        ''' <summary>
        ''' Get current user level
        ''' </summary>
        ''' <value>20070417</value>
        ''' <remarks>different from UserRole that represents the business role</remarks>
        ReadOnly Property UserLevel() As Integer

#End Region

#Region "properties and methods specific to the current navigation group and parameters"


        ''' <summary>
        ''' Register a Guimanager for a group
        ''' </summary>
        ''' <param name="aStrGroupId">group id</param>
        ''' <param name="aStrAspect">aspect invoke mode as enumeration see Mirror groupaspectmap to resolve</param>
        ''' <param name="aTrigger">trigger</param>
        ''' <param name="abNotify">notify flag</param>
        ''' <returns>true if OK</returns>
        ''' <remarks>20.11.2007</remarks>
        Function RegisterGroup(ByVal aStrGroupId As String, _
                               ByVal aStrAspect As String, _
                               ByVal aTrigger As IGUIObserver, _
                               ByVal abNotify As Boolean) As Boolean

        ''' <summary>
        ''' Deregister a GuiManager
        ''' </summary>
        ''' <param name="aStrGroupId">group id</param>
        ''' <param name="aStrAspect">aspect mode see current group</param>
        ''' <param name="aTrigger">trigger</param>
        ''' <param name="abNotify">notify flag</param>
        ''' <returns>true if OK</returns>
        ''' <remarks>02.10.2007</remarks>
        Function DeregisterGroup(ByVal aStrGroupId As String, _
                                 ByVal aStrAspect As String, _
                                 ByVal aTrigger As IGUIObserver, _
                                 ByVal abNotify As Boolean) As Boolean

        ''' <summary>
        ''' Request a single read operation
        ''' </summary>
        ''' <param name="aStrGroupId">group id</param>
        ''' <param name="aStrAspect">aspect mode see current group</param>
        ''' <param name="aReadChilds">read child groups flag<br/>
        ''' if the parameters of the child groups are already invalid modified
        ''' an according message is raised</param>
        ''' <returns>true if OK</returns>
        ''' <remarks>18.11.2007</remarks>
        Function ReadGroupParameter(ByVal astrGuiId As String, _
                                    ByVal aStrGroupId As String, _
                                    ByVal aStrAspect As String, _
                                    ByVal aReadChilds As Boolean) As Boolean

        ''' <summary>
        ''' Request a single write operation
        ''' </summary>
        ''' <param name="aStrGroupId">group id</param>
        ''' <param name="aStrAspect">aspect mode see current group</param>
        ''' <param name="aWriteChilds">write child groups flag<br/>
        ''' if the parameters of the child groups are already invalid modified
        ''' an according message is raised</param>
        ''' <returns>true if OK</returns>
        ''' <remarks>18.11.2007</remarks>
        Function WriteGroupParameter(ByVal astrGuiId As String, _
                                     ByVal aStrGroupId As String, _
                                     ByVal aStrAspect As String, _
                                     ByVal aWriteChilds As Boolean) As Boolean

        ''' <summary>
        ''' Request a periodical read operation
        ''' </summary>
        ''' <param name="anMilliseconds">cycletime in milli seconds</param>
        ''' <param name="aStrGroupId">group id</param>
        ''' <param name="aStrAspect">aspect mode see current group</param>
        ''' <param name="aReadChilds">read child groups flag<br/>
        ''' if the parameters of the child groups are already invalid modified
        ''' an according message is raised</param>
        ''' <returns>true if OK</returns>
        ''' <remarks>18.11.2007</remarks>
        Function CyclicRefreshGroupParameter(ByVal anMilliseconds As Integer, _
                                             ByVal astrGuiId As String, _
                                             ByVal aStrGroupId As String, _
                                             ByVal aStrAspect As String, _
                                             ByVal aReadChilds As Boolean) As Boolean

        ''' <summary>
        ''' execute an action or request from an action parameter
        ''' </summary>
        ''' <param name="astrGuiId">invoke id of the transit interface</param>
        ''' <param name="aParameter">action parameter object</param>
        ''' <returns>true if OK</returns>
        ''' <remarks>14.02.2008</remarks>
        Function DoParameterAction(ByVal astrGuiId As String, _
                                   ByVal aParameter As IGUIParameter) As Boolean


        ''' <summary>
        ''' cancels all pending read or write operations
        ''' </summary>
        ''' <param name="astrGuiId">invoke id of the transit interface</param>
        ''' <returns>true if OK</returns>
        ''' <remarks>
        ''' 08.11.2007
        ''' 07.08.2007
        ''' </remarks>
        Function CancelReadWriteParameter(ByVal astrGuiId As String) As Boolean

        ''' <summary>
        ''' Request a print of a report
        ''' </summary>
        ''' <param name="aPrintChilds">print childs flag</param>
        ''' <returns>true if OK</returns>
        ''' <remarks>31.08.2007</remarks>
        Function PrintGroupParameter(ByVal astrFunctionCall As String, _
                                     ByVal astrNodeKey As String, _
                                     ByVal aPrintChilds As Boolean) As Boolean

#End Region

#Region "properties and methods for languages"


        ''' <summary>
        ''' Return the list of language ids
        ''' </summary>
        ''' <value>one digit language id</value>
        ''' <returns>array of the language ids available</returns>
        ''' <remarks>20070202</remarks>
        ReadOnly Property LanguageIds() As Integer()


        ''' <summary>
        ''' Get/Set current language id
        ''' </summary>
        ''' <value>20070322</value>
        ''' <remarks>the value is identical with the ids in the OwnerGUI Plugin xml
        ''' </remarks>
        Property CurrentLanguageId() As Integer

#End Region

#Region "delayed command handling"

        ''' <summary>
        ''' Edit parameter including check, that new value differs from old one
        ''' </summary>
        ''' <param name="astrInvokeId">identification of object</param>
        ''' <param name="aParameter">parameter object</param>
        ''' <param name="aValue">parameter values</param>
        ''' <returns>true if the value has changed</returns>
        ''' <remarks>20080205</remarks>
        ''' <seealso cref="IGUIStatusAspects.IsInvalidModified">How to set the invalid modified status</seealso>
        Function EditParameter(ByVal astrInvokeId As String, _
                               ByVal aParameter As Remoting.IGUIParameter, _
                               ByVal aValue As String) As Boolean
#End Region

#Region "properties and methods for GUIs that work in user own threads (e.g. FDT)"

        ''' <summary>
        ''' Get an Environment class instance with fundamental host functions
        ''' </summary>
        ''' <returns>Environment class instance</returns>
        ''' <remarks>06.03.2008</remarks>
        ReadOnly Property Environment() As IGUIAppEnvironment

#End Region

#Region "ActiveX call verification method"

        ''' <summary>
        ''' Checks whether a function call to be performed is marked as a plugin function
        ''' by the DummyGui object on the device localhost.
        ''' </summary>
        ''' <param name="aFunctionCall">Function call string to be checked. syntax is:
        ''' "MLFP::&lt;FunctionId&gt;".</param>
        ''' <returns>True if the function entry is valid for the active x control.</returns>
        ''' <remarks>14.06.2006</remarks>
        Function IsValidActiveXFunctionCall(ByVal aFunctionCall As String) As Boolean

#End Region

#Region "add 2008-08-11"

        ''' <summary>
        ''' get parameter source by its id. If parameter does not exist or the id is invalid <br/>
        ''' that means its not in the range of [1..Parameter count], Nothing is returned
        ''' </summary>
        ''' <param name="astrName">id of the parameter</param>
        ''' <returns>parameter source</returns>
        ''' <remarks>
        ''' 13.09.2011
        ''' </remarks>
        ''' <revision>20080811</revision>
        Function GetParameter(ByVal astrName As String) As Remoting.IGUIParameter

#End Region

#Region "method to check whether single nodes can be reported "

        ''' <summary>
        ''' Checks whether a function call node if printable using a print button and
        ''' IGUIMirror.PrintGroupParameter
        ''' </summary>
        ''' <param name="aFunctionCall">function call string to be checked. Syntax is:
        ''' "MLFP::&lt;FunctionId&gt;"</param>
        ''' <returns>True if printing is supported, False otherwise</returns>
        ''' <remarks>05.12.2008</remarks>
        Function IsFunctionPrintable(ByVal aFunctionCall As String) As Boolean

#End Region

    End Interface
End Namespace
