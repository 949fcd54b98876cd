Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' external control of a parameter or node, wrapped by IGUINotification.CreateExternalControl
    ''' into an IGUIDataControl
    ''' </summary>
    Public Interface IGUIExternalControl

    End Interface

End Namespace
