' Ties one fixed bus category GUID to the FF-specific parts: the factory hands out database
' creator delegates, an FF data model, a new H1 communication protocol object and FF command
' wrappers. The factory reaches CFFDtmDataModel through CreateDataModelObject, which wraps any
' model already held by the runtime context. The data model keeps device id, VFD tag and selector
' in its own fields and maps the PD tag onto the base NodeName value. It accepts a database key
' only after ReadUDBInfoFromXmlFragment succeeds, and it calls InitUDBInfo after both base
' initialisation paths.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.DataServer
Imports MIDETRA.DTM.Model.CommunicationModel
Imports MIDETRA.DTM.Model.CommunicationModel.FF

Namespace DeviceDTM.Business

    ''' <summary>Factory class to create business logic objects depending on the active bus category. To get a protocol specific factory class handle, etend this base class.</summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Class CFFProtocolFactory
        Inherits CDtmProtocolFactory

        Public Sub New()
            ' The field is written directly rather than through the property setter. It holds the
            ' same GUID the setter accepts, so the default state is always a value the setter
            ' would allow.
            m_ActiveBusCategory = "036D1691-387B-11D4-86E1-00E0987270B9"
        End Sub

        ''' <summary>Specifies the bus category to implement. Property get/set functions will verify, whether the value string matches with the protocol GUID.</summary>
        Public Overrides Property ActiveBusCategory() As String
            Get
                Return (m_ActiveBusCategory)
            End Get
            Set(ByVal Value As String)
                ' Only the single supported GUID passes, compared with GuidStringsMatch rather
                ' than plain string equality. Any other value throws, and m_ActiveBusCategory
                ' keeps its previous value.
                If CRTContext.GuidStringsMatch(Value, "036D1691-387B-11D4-86E1-00E0987270B9") Then
                    m_ActiveBusCategory = Value
                Else
                    Throw New InvalidOperationException(String.Format("Unsupported bus category '{0}' rejected.", Value))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Packs the current category with the FF communication and module Create delegates. The
        ''' two remaining creator slots are passed as Nothing.
        ''' </summary>
        Public Overrides Function GetDatabaseCreators() As CTrovisModelBase.TCreators
            Return New CTrovisModelBase.TCreators( _
                                        m_ActiveBusCategory, _
                                        AddressOf CFFCommunicationBase.Create, _
                                        AddressOf CTrovisCommunicationModule.Create, _
                                        Nothing, _
                                        Nothing)
        End Function

        ''' <summary>Creates a data model object with hardcoded FF specific data.</summary>
        Public Overrides Function CreateDataModelObject( _
                                        ByVal aRTContext As CRTContext) As CDtmDataModel
            Dim dtmDataModel As CDtmDataModel = Nothing
            ' With no model in the context, a fresh FF model is bound to this factory by its
            ' constructor. Otherwise the FF model is built from the existing one, and the
            ' single-argument constructor takes no factory. ProtocolFactory must therefore be
            ' assigned afterwards.
            If aRTContext.DataModel Is Nothing Then
                dtmDataModel = New CFFDtmDataModel(aRTContext, Me)
            Else
                dtmDataModel = New CFFDtmDataModel(CType(aRTContext.DataModel, CDtmDataModel))
                dtmDataModel.ProtocolFactory = Me
            End If
            Return dtmDataModel
        End Function

        ''' <summary>Reads the module information from the database, initializes the proper communication driver and protocol for the run time context.</summary>
        Public Overrides Function CreateCommProtocolObject() As CRTCommProtocol

            ' Each call returns a new protocol instance, so no communication state is shared
            ' between calls.
            Return New MIDETRA.DTM.FDT.Comm_FF.CCommFFH1Protocol

        End Function

        Public Overrides Function CreateCommandObject( _
                                        ByVal aCommand As CCommand, _
                                        ByVal bDownload As Boolean, _
                                        ByVal aRTContext As CRTContext, _
                                        ByVal aSuspendedCommandList As CCommandList) As CDtmCommand
            Return New CFFDtmCommand(aCommand, bDownload, aRTContext, aSuspendedCommandList)
        End Function

    End Class


    ''' <summary>Represents the data model for this communcation protocol family.</summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Partial Public Class CFFDtmDataModel
        Inherits CDtmDataModel

        Public Sub New(ByVal aRtContext As CRTContext)
            ' This overload creates its own CFFProtocolFactory instead of receiving one.
            MyBase.New(aRtContext, New CFFProtocolFactory)
        End Sub

        Public Sub New(ByVal aRtContext As CRTContext, _
                       ByVal aProtocolFactory As CFFProtocolFactory)
            MyBase.New(aRtContext, aProtocolFactory)
        End Sub

        Public Sub New(ByVal aDataModel As CDtmDataModel)
            ' No factory is set here. Callers such as CreateDataModelObject assign ProtocolFactory
            ' themselves.
            MyBase.New(aDataModel)
        End Sub

        Protected Overrides Function DeviceDataKeyToParamName( _
                                        ByVal aKey As IRTDataModel.RTDeviceDataKey) As String
            ' Only DeviceDbKey gets an FF-specific parameter name. Every other key falls through
            ' to the base mapping.
            If aKey = IRTDataModel.RTDeviceDataKey.DeviceDbKey Then
                Return "_MAIN.UDB_INFO"
            End If

            Return MyBase.DeviceDataKeyToParamName(aKey)
        End Function

        ''' <summary>
        ''' These three values are held in this object and not forwarded to the base DeviceData
        ''' store. Selector starts at 0, and the two strings start as Nothing.
        ''' </summary>
        Private m_Device_VFDTag As String = Nothing
        Private m_Device_Selector As Int32 = 0
        Private m_Device_Id As String = Nothing

        Default Public Overrides Property DeviceData(ByVal aKey As IRTDataModel.RTDeviceDataKey) As Object
            Get
                Select Case aKey
                    Case IRTDataModel.RTDeviceDataKey.DeviceId : Return m_Device_Id
                    Case IRTDataModel.RTDeviceDataKey.VfdTag : Return m_Device_VFDTag
                    ' PDTag has no storage of its own. Reads return the base NodeName value, and
                    ' the setter below ignores writes with a warning.
                    Case IRTDataModel.RTDeviceDataKey.PDTag : Return MyBase.DeviceData(IRTDataModel.RTDeviceDataKey.NodeName)
                    Case IRTDataModel.RTDeviceDataKey.Selector : Return (m_Device_Selector)
                    Case Else
                        Return MyBase.DeviceData(aKey)
                End Select
            End Get
            Set(ByVal Value As Object)
                If aKey = IRTDataModel.RTDeviceDataKey.DeviceDbKey Then                ' db key
                    ' The key is stored only when it is non-blank after trimming and
                    ' ReadUDBInfoFromXmlFragment returns True. AndAlso keeps the parse from
                    ' running on blank input. When either test fails the assignment is dropped
                    ' silently, and the previous key stays.
                    If CRTConvStr.NothingToEmptyString(CStr(Value)).Trim().Length > 0 AndAlso ReadUDBInfoFromXmlFragment(CStr(Value)) Then
                        MyBase.DeviceData(IRTDataModel.RTDeviceDataKey.DeviceDbKey) = CStr(Value)
                    End If
                ElseIf aKey = IRTDataModel.RTDeviceDataKey.DeviceId Then
                    m_Device_Id = CStr(Value)
                ElseIf aKey = IRTDataModel.RTDeviceDataKey.VfdTag Then       ' device phys ok tag
                    m_Device_VFDTag = CStr(Value)
                ElseIf aKey = IRTDataModel.RTDeviceDataKey.PDTag Then        ' device phys pd tag
                    RTContext.Tracer.ReportMessage(String.Format("Assignment of physical device tag '{0}' ignored.", Value), ITracer.RTSeverity.Warning)
                ElseIf aKey = IRTDataModel.RTDeviceDataKey.Selector Then
                    ' CInt converts the boxed value and throws if it cannot be converted to an
                    ' integer.
                    m_Device_Selector = CInt(Value)
                Else
                    MyBase.DeviceData(aKey) = Value
                End If
            End Set
        End Property

        Public Overrides Sub InitNew(ByVal aDtmInit As CRTDtmInit)

            ' The base initialisation runs first, then InitUDBInfo; ReadFromPropBag below keeps
            ' the same order.
            MyBase.InitNew(aDtmInit)

            ' adding data initialized in the protocol factory
            InitUDBInfo()
        End Sub

        Public Overrides Sub ReadFromPropBag(ByVal aPropBag As CRTPropertyBag)
            MyBase.ReadFromPropBag(aPropBag)

            ' adding data initialized in the protocol factory
            InitUDBInfo()
        End Sub
    End Class

End Namespace
