Option Strict On
Option Explicit On

Imports System.Xml

Namespace Remoting

    ''' <summary>
    ''' Definition of interface implemented in the Manager library
    ''' and used in the Framework Lib for message boxes and other 
    ''' system calls.
    ''' </summary>
    Public Interface IGUIAppEnvironment

        ''' <summary>
        ''' displays a message on the screen or to notify a problem
        ''' </summary>
        ''' <param name="aMsgText">message text displayed to the user <br/>
        ''' (and to the developer as part of aMethod already))</param>
        ''' <param name="aTitle">the title of the MessageBox (or SMS etc.) used<br/>
        ''' to differenciate between the connections</param>
        ''' <param name="aButtons">DialogButtons are optional Default OK. <br/>
        ''' If only one text shall be displayed <br/>
        ''' and no response from the user is required nothing must be specified.  <br/>
        ''' The system implementation can overwrite this value depending on the context</param>
        ''' <param name="aIcon">DialogIcon is optional. Default value is Exclamation.<br/>
        ''' The system implementation can overwrite this value depending on the context</param>
        ''' <param name="aDefButton">aDefaultButton is optional. Default value is DefaultButton1. <br/>
        ''' The system implementation can overwrite this value depending on the context</param>
        ''' <param name="aHelpFile">path and filename to access the offline help file and provide<br/>
        ''' a corresponding button if specified <br/>
        ''' if unspecified the provider thinks, that the current help-system provides the Help</param>
        ''' <param name="aHelpContext">The key to the proper help page in the help file (if specified) </param>
        ''' <returns><see cref="System.Windows.Forms.DialogResult">DialogResult</see> The reaction of the user</returns>
        Function DisplayMessage(ByVal aMsgText As String, _
                                Optional ByVal aTitle As String = Nothing, _
                                Optional ByVal aButtons As MessageBoxButtons = MessageBoxButtons.OK, _
                                Optional ByVal aIcon As MessageBoxIcon = MessageBoxIcon.Exclamation, _
                                Optional ByVal aDefButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, _
                                Optional ByVal aHelpFile As String = Nothing, _
                                Optional ByVal aHelpContext As String = Nothing) As DialogResult

        ''' <summary>
        ''' trace on debug or release events if wanted and provides a user information message
        ''' </summary>
        ''' <param name="aMsgText">the message including sufficient information as for example variable values and/or its path</param>
        Sub LogErrorMessage(ByVal aMsgText As String)


        ''' <summary>
        ''' return application path 
        ''' </summary>
        ReadOnly Property ApplicationPath() As String

        ''' <summary>
        ''' return config value derived from assembly infos and may be others
        ''' </summary>
        ''' <param name="aKey">Key: Name of the configuration value</param>
        ''' <param name="aDefaultValue">Default string if the config value does not exist</param>
        ''' <returns>config value for the key of type conformable to the last parameter</returns>
        ''' <remarks>config values must be set with the enum values of the enum to be 
        ''' deserialized set in configuration.xml as constant value</remarks>
        Function GetConfigValue(ByVal aKey As String, ByVal aDefaultValue As Object) As Object

        ''' <summary>
        ''' Check if own PrivateDialogs should be used
        ''' </summary>
        ''' <remarks>13.06.2006</remarks>
        ReadOnly Property PrivateDialogEnabled() As Boolean


        ''' <summary>
        ''' A change of this label is announced to observers through the
        ''' GuiAppropriateGuiLabelChanged event.
        ''' </summary>
        ReadOnly Property AppropriateGuiLabel() As String
    End Interface


End Namespace
