Option Strict On
Option Explicit On

Namespace FDT.Runtime

    ''' <summary>
    ''' What the frame hands over when it creates a new DTM instance: the device's node name and
    ''' its address on the bus.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Class CRTDtmInit
        Public NodeName As String = String.Empty
        Public NodeId As Integer = 0
        Public Selector As Integer = 0
        Public VfdTag As String = String.Empty
    End Class

    ''' <summary>
    ''' Persistent data of a DTM instance, stored by the frame: values by parameter name.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Class CRTPropertyBag
        Inherits Dictionary(Of String, Object)
    End Class

End Namespace
