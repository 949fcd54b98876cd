Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' external control of a parameter or node, wrapped by IGUINotification.CreateExternalControl
    ''' into an IGUIDataControl
    ''' </summary>
    Public Interface IGUIExternalControl

        ''' <summary>
        ''' the Windows Forms control that the host shows for the parameter or node
        ''' </summary>
        ReadOnly Property FormControl() As Control

    End Interface

End Namespace
