Option Strict On
Option Explicit On

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.Model.DataServer
Imports MIDETRA.DTM.Model.CommunicationModel

Namespace DeviceDTM.Business

    ''' <summary>Base of the factories that create the business objects of a bus category.</summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public MustInherit Class CDtmProtocolFactory

        Protected m_ActiveBusCategory As String = String.Empty

        Public Overridable Property ActiveBusCategory() As String
            Get
                Return m_ActiveBusCategory
            End Get
            Set(ByVal Value As String)
                m_ActiveBusCategory = Value
            End Set
        End Property

        ''' <summary>The creators of the communication model that the data model builds over the model database.</summary>
        Public MustOverride Function GetDatabaseCreators() As CTrovisModelBase.TCreators

        Public MustOverride Function CreateDataModelObject(ByVal aRTContext As CRTContext) As CDtmDataModel

        Public MustOverride Function CreateCommProtocolObject() As CRTCommProtocol

        Public MustOverride Function CreateCommandObject(ByVal aCommand As CCommand, ByVal bDownload As Boolean, _
                                                         ByVal aRTContext As CRTContext, ByVal aSuspendedCommandList As CCommandList) As CDtmCommand

    End Class

End Namespace
