Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' Interface for the communication state
    ''' </summary>
    Public Interface IGUICommunicator

        ''' <summary>
        ''' true if the communication is done via FDT
        ''' </summary>
        ReadOnly Property IsFdtCommunication() As Boolean

        ''' <summary>
        ''' current connection state
        ''' </summary>
        ReadOnly Property CommState() As ConnectionStates

        ''' <summary>
        ''' current communication in progress state
        ''' </summary>
        ReadOnly Property CommunicationInProgressState() As CommunicationInProgressStates

        ''' <summary>
        ''' Get/Set whether the communication is disturbed
        ''' </summary>
        Property Disturbed() As Boolean

    End Interface

End Namespace
