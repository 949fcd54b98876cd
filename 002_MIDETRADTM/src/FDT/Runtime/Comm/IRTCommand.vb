Option Strict On
Option Explicit On

Namespace FDT.Runtime.Comm

    ''' <summary>
    ''' A command sent in a transaction: it fills the request packet and evaluates the response.
    ''' </summary>
    Public Interface IRTCommand

        Function BuildTransactionRequest(ByVal aRTContext As CRTContext, ByVal aRequest As CRTCommPacket, ByVal abDownload As Boolean) As Boolean

        Function EvaluateTransactionResponse(ByVal aRTContext As CRTContext, ByVal aResponse As CRTCommPacket, ByVal abDownload As Boolean) As Boolean

    End Interface

    ''' <summary>
    ''' The communication channel that the frame hands to the DTM: it takes a request XML and
    ''' gives the response XML.
    ''' </summary>
    Public Interface IRTCommChannel

        Function Transact(ByVal astrRequestXml As String) As String

    End Interface

End Namespace
