Option Strict On
Option Explicit On

''' <summary>
''' interface for the status bar control
''' </summary>
Public Interface IGUIStatusBar

    ''' <summary>
    ''' panel of the status bar with the given index
    ''' </summary>
    ''' <param name="aIndex">index of the panel</param>
    Default ReadOnly Property Panel(ByVal aIndex As Integer) As Object

End Interface
