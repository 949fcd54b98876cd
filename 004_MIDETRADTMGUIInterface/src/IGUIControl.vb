Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' interface for GUI controls hosted in the container
''' </summary>
<ComVisible(False)> _
Public Interface IGUIControl

    ''' <summary>
    ''' Check whether the GUI is online
    ''' </summary>
    ReadOnly Property IsOnline() As Boolean

    ''' <summary>
    ''' function call string of the GUI
    ''' </summary>
    ReadOnly Property FunctionCall() As String

    ''' <summary>
    ''' function id of the GUI
    ''' </summary>
    ReadOnly Property FunctionId() As String

    ''' <summary>
    ''' invoke id of the GUI
    ''' </summary>
    ReadOnly Property InvokeId() As String

    ''' <summary>
    ''' state of the data set shown by the GUI
    ''' </summary>
    ReadOnly Property GetGUIDataSetState() As ParameterState

    ''' <summary>
    ''' Get/Set whether closing was requested by the action area
    ''' </summary>
    Property CloseRequestedByActionArea() As Boolean

End Interface
