Option Strict On
Option Explicit On

Imports System.Xml
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.Model.DataModel
Imports MIDETRA.DTM.Model.DataServer
Imports MIDETRA.DTM.Model.CommunicationModel

Namespace DeviceDTM.Business

    ''' <summary>
    ''' Data model of a DTM instance: the device data, and the communication model of the
    ''' device that the protocol factory's creators build over the model database.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Class CDtmDataModel
        Implements IRTDataModel

        Private Const UDB_INFO_ELEMENT As String = "UDBInfo"

        Private m_RTContext As CRTContext
        Private m_ProtocolFactory As CDtmProtocolFactory
        Private m_DeviceData As New Dictionary(Of IRTDataModel.RTDeviceDataKey, Object)
        Private m_CommunicationModule As CTrovisCommunicationModule = Nothing

        Public Sub New(ByVal aRTContext As CRTContext, ByVal aProtocolFactory As CDtmProtocolFactory)
            m_RTContext = aRTContext
            m_ProtocolFactory = aProtocolFactory
        End Sub

        ''' <summary>A copy of aDataModel's device data in the same context.</summary>
        Public Sub New(ByVal aDataModel As CDtmDataModel)
            m_RTContext = aDataModel.m_RTContext
            m_ProtocolFactory = aDataModel.m_ProtocolFactory
            m_DeviceData = New Dictionary(Of IRTDataModel.RTDeviceDataKey, Object)(aDataModel.m_DeviceData)
        End Sub

        Public Property ProtocolFactory() As CDtmProtocolFactory
            Get
                Return m_ProtocolFactory
            End Get
            Set(ByVal Value As CDtmProtocolFactory)
                m_ProtocolFactory = Value
            End Set
        End Property

        Public ReadOnly Property RTContext() As CRTContext
            Get
                Return m_RTContext
            End Get
        End Property

        ''' <summary>The device's commands from the model database, set up by InitUDBInfo.</summary>
        Public ReadOnly Property CommunicationModule() As CTrovisCommunicationModule
            Get
                Return m_CommunicationModule
            End Get
        End Property

        ''' <summary>Device data by key; an unset key gives Nothing.</summary>
        Default Public Overridable Property DeviceData(ByVal aKey As IRTDataModel.RTDeviceDataKey) As Object Implements IRTDataModel.DeviceData
            Get
                Dim value As Object = Nothing
                m_DeviceData.TryGetValue(aKey, value)
                Return value
            End Get
            Set(ByVal Value As Object)
                m_DeviceData(aKey) = Value
            End Set
        End Property

        ''' <summary>Name of the parameter that holds a key's value in the property bag and the model database.</summary>
        Protected Overridable Function DeviceDataKeyToParamName(ByVal aKey As IRTDataModel.RTDeviceDataKey) As String
            Return "_MAIN." & aKey.ToString().ToUpperInvariant()
        End Function

        ''' <summary>A new instance: the node name and bus address the frame gives.</summary>
        Public Overridable Sub InitNew(ByVal aDtmInit As CRTDtmInit)
            DeviceData(IRTDataModel.RTDeviceDataKey.NodeName) = aDtmInit.NodeName
            DeviceData(IRTDataModel.RTDeviceDataKey.NodeId) = aDtmInit.NodeId
            DeviceData(IRTDataModel.RTDeviceDataKey.Selector) = aDtmInit.Selector
            DeviceData(IRTDataModel.RTDeviceDataKey.VfdTag) = aDtmInit.VfdTag
        End Sub

        ''' <summary>A stored instance: each key the bag holds under its parameter name.</summary>
        Public Overridable Sub ReadFromPropBag(ByVal aPropBag As CRTPropertyBag)
            For Each key As IRTDataModel.RTDeviceDataKey In [Enum].GetValues(GetType(IRTDataModel.RTDeviceDataKey))
                Dim value As Object = Nothing
                If aPropBag.TryGetValue(DeviceDataKeyToParamName(key), value) Then DeviceData(key) = value
            Next
        End Sub

        ''' <summary>
        ''' Builds the communication model of the device over the context's model database through
        ''' the factory's creators, and takes the device DB key from the model database's UDB info
        ''' where none is set yet.
        ''' </summary>
        Public Overridable Sub InitUDBInfo()
            Dim modelDatabase As CTrovisModelDatabase = m_RTContext.ModelDatabase
            Dim creators As CTrovisModelBase.TCreators = m_ProtocolFactory.GetDatabaseCreators()
            Dim communicationBase As CTrovisCommunicationBase = creators.CommunicationBaseCreator(modelDatabase, modelDatabase.FileName, creators.strProtocol)
            m_CommunicationModule = creators.CommunicationModuleCreator(communicationBase)
            If DeviceData(IRTDataModel.RTDeviceDataKey.DeviceDbKey) Is Nothing Then
                DeviceData(IRTDataModel.RTDeviceDataKey.DeviceDbKey) = modelDatabase.GetParameter(DeviceDataKeyToParamName(IRTDataModel.RTDeviceDataKey.DeviceDbKey))
            End If
        End Sub

        ''' <summary>
        ''' True where astrXml is a UDBInfo element naming the device (manufacturer, device type
        ''' and revision); anything else is refused without an error.
        ''' </summary>
        Public Function ReadUDBInfoFromXmlFragment(ByVal astrXml As String) As Boolean
            Try
                Dim element As XmlElement = m_RTContext.XmlHelpers.CreateDocFromXML(astrXml, False).DocumentElement
                If element.LocalName = UDB_INFO_ELEMENT Then
                    For Each strAttribute As String In New String() {"manufacturerId", "deviceType", "deviceRevision"}
                        m_RTContext.XmlHelpers.ReadAttribute(strAttribute, element, vbNullString, True)
                    Next
                    Return True
                End If
            Catch ex As Exception
            End Try
            Return False
        End Function

    End Class

End Namespace
