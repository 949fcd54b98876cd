Option Strict On
Option Explicit On

Namespace Global.MIDETRA.DTM.PrivateFunctions

    ''' <summary>
    ''' A panel that a private function returns for the host to show.
    ''' </summary>
    Public Interface IExternGUIControl
        ''' <summary>Raised when the panel changed its arguments, so the host takes the new values.</summary>
        Event UpdateDataFromExternalControl(ByVal aControl As IExternGUIControl)
        ''' <summary>Ends the panel's work and frees it.</summary>
        Function Close() As Boolean
        Sub SetLanguage(ByVal astrLanguage As String)
        ''' <summary>The host changed the panel's arguments.</summary>
        Sub UpdateDataToExternalControl()
        ''' <summary>The host's answer to one transaction of the panel.</summary>
        Sub CommunicationFinished(ByVal aArgs As ICommunicationItemEventArgs)
    End Interface

End Namespace
