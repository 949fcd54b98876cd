Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' Interface for the data of the application area
    ''' </summary>
    Public Interface IGUIApplicationArea

        ''' <summary>
        ''' icons representing parameter states
        ''' </summary>
        ReadOnly Property ParameterImageList() As Hashtable

        ''' <summary>
        ''' icons representing value states
        ''' </summary>
        ReadOnly Property ValueImageList() As Hashtable

        ''' <summary>
        ''' true if invisible parameters shall be shown
        ''' </summary>
        ReadOnly Property ShowInvisibleParameter() As Boolean

    End Interface

End Namespace
