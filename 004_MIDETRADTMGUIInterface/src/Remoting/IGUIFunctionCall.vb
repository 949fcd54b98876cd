Option Strict On
Option Explicit On

Imports System.ComponentModel


Namespace Remoting


    ''' <summary>
    ''' Interface for ParameterList or printing of a function
    ''' </summary>
    Public Interface IGUIFunctionCall

        ''' <summary>
        ''' function id for all parameters that is the major key
        ''' </summary>
        ReadOnly Property FunctionId() As Integer

        ''' <summary>
        ''' Check whether the proper GUI is online
        ''' </summary>
        ''' <value>True if GUI is online (the panel is open)</value>
        ReadOnly Property IsOnline() As Boolean

    End Interface
End Namespace
