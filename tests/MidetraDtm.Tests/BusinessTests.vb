Option Strict On

Imports MIDETRA.DTM.DeviceDTM.Business
Imports MIDETRA.DTM.FDT.Comm_FF
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.CommunicationModel.FF
Imports Key = MIDETRA.DTM.FDT.Runtime.IRTDataModel.RTDeviceDataKey

Public Class BusinessTests

    ''' <summary>
    ''' xUnit creates a new class instance for each test, so every test starts with an empty tracer
    ''' and zero warning and error counts.
    ''' </summary>
    Private m_Tracer As New CTestTracer()

    ''' <summary>
    ''' The bus category can be set once. After that, assigning a different category throws
    ''' InvalidOperationException, while the stored value stays readable.
    ''' </summary>
    <Fact>
    Public Sub Factory_KeepsTheFFBusCategoryAndCreatesTheFFObjects()
        Dim factory As New CFFProtocolFactory()
        factory.ActiveBusCategory = "{036d1691-387b-11d4-86e1-00e0987270b9}"
        Assert.Equal("{036d1691-387b-11d4-86e1-00e0987270b9}", factory.ActiveBusCategory)
        Assert.Throws(Of InvalidOperationException)(Sub() factory.ActiveBusCategory = "036D1691-387B-11D4-86E1-00E0987270BA")
        Assert.IsType(Of CCommFFH1Protocol)(factory.CreateCommProtocolObject())
        ' The context takes the output folder and the tracer. Its ModelDatabase is later handed to
        ' the communication base creator.
        Dim context As New CRTContext(AppDomain.CurrentDomain.BaseDirectory, m_Tracer)
        Dim model As CDtmDataModel = factory.CreateDataModelObject(context)
        Assert.IsType(Of CFFDtmDataModel)(model)
        Assert.IsType(Of CFFDtmCommand)(factory.CreateCommandObject(Nothing, False, context, Nothing))
        Dim creators As MIDETRA.DTM.Model.DataServer.CTrovisModelBase.TCreators = factory.GetDatabaseCreators()
        ' The creator is called with the context's database, an empty name and the protocol string
        ' that the creators themselves carry.
        Assert.IsType(Of CFFCommunicationBase)(creators.CommunicationBaseCreator(context.ModelDatabase, "", creators.strProtocol))
        ' a context that has a data model gets a copy of it, pointed at this factory
        model(Key.NodeName) = "N1"
        context.DataModel = model
        ' A second factory copies the context's model instead of creating an empty one. The copy
        ' is a separate object that still carries the NodeName set above, and its ProtocolFactory
        ' is not the first factory.
        Dim copy As CDtmDataModel = New CFFProtocolFactory().CreateDataModelObject(context)
        Assert.NotSame(model, copy)
        Assert.Equal("N1", copy(Key.NodeName))
        Assert.NotSame(factory, copy.ProtocolFactory)
    End Sub

    <Fact>
    Public Sub DataModel_KeepsEachDeviceDataKeyItsWay()
        ' NewDtm initialises the model at node 20 with node name FT-4711 and VFD tag VFD1.
        Dim model As CDtmDataModel = CType(NewDtm(m_Tracer, 20).DataModel, CDtmDataModel)
        Assert.Equal("FT-4711", model(Key.PDTag))
        ' PDTag cannot be written directly: the assignment is ignored and logged as exactly one
        ' warning. The tag instead follows NodeName, as the next two lines show.
        model(Key.PDTag) = "OTHER"
        Assert.Equal("FT-4711", model(Key.PDTag))
        Assert.Equal(1, m_Tracer.Count(ITracer.RTSeverity.Warning))
        model(Key.NodeName) = "PT-1"
        Assert.Equal("PT-1", model(Key.PDTag))
        ' Selector and DeviceId are stored as given, and VfdTag still holds VFD1 from InitNew.
        ' Concatenated, the three values read "4D1VFD1".
        model(Key.Selector) = 4
        model(Key.DeviceId) = "D1"
        Assert.Equal("4D1VFD1", model(Key.Selector).ToString() & model(Key.DeviceId).ToString() & model(Key.VfdTag).ToString())
        ' InitNew took the device DB key from the model database's UDB info; another key only as valid UDB info
        Dim strUdbInfo As String = CStr(model(Key.DeviceDbKey))
        Assert.StartsWith("<UDBInfo manufacturerId=""0x4D4454""", strUdbInfo)
        ' Neither a non-UDBInfo element nor a blank string replaces the key, and neither logs an
        ' error. The UDB info taken by InitNew stays in place.
        model(Key.DeviceDbKey) = "<Other/>"
        model(Key.DeviceDbKey) = " "
        Assert.Equal(strUdbInfo, model(Key.DeviceDbKey))
        Assert.Equal(0, m_Tracer.Count(ITracer.RTSeverity.Error))
        ' A UDBInfo element carrying manufacturerId, deviceType and deviceRevision is accepted and
        ' replaces the stored key.
        model(Key.DeviceDbKey) = "<UDBInfo manufacturerId=""1"" deviceType=""2"" deviceRevision=""3""/>"
        Assert.Contains("deviceType=""2""", CStr(model(Key.DeviceDbKey)))
        ' After InitNew, the communication module holds three commands.
        Assert.Equal(3, model.CommunicationModule.Commands.Count)
    End Sub

    ''' <summary>
    ''' ReadFromPropBag maps _MAIN.NODENAME to PDTag and _MAIN.NODEID to NodeId. Even without
    ''' _MAIN.UDB_INFO in the bag, it ends with a UDBInfo device key and the three commands set up.
    ''' </summary>
    <Fact>
    Public Sub DataModel_ReadFromPropBagEndsWithTheUDBInfoSetUp()
        Dim context As New CRTContext(AppDomain.CurrentDomain.BaseDirectory, m_Tracer)
        Dim model As CFFDtmDataModel = CType(New CFFProtocolFactory().CreateDataModelObject(context), CFFDtmDataModel)
        Dim bag As New CRTPropertyBag()
        bag("_MAIN.NODENAME") = "FT-9"
        bag("_MAIN.NODEID") = 17
        model.ReadFromPropBag(bag)
        Assert.Equal("FT-9|17", CStr(model(Key.PDTag)) & "|" & CStr(model(Key.NodeId)))
        Assert.StartsWith("<UDBInfo", CStr(model(Key.DeviceDbKey)))
        Assert.Equal(3, model.CommunicationModule.Commands.Count)
        ' On a second read, a _MAIN.UDB_INFO entry in the bag overrides the default UDB info.
        bag("_MAIN.UDB_INFO") = "<UDBInfo manufacturerId=""9"" deviceType=""9"" deviceRevision=""9""/>"
        model.ReadFromPropBag(bag)
        Assert.Contains("manufacturerId=""9""", CStr(model(Key.DeviceDbKey)))
    End Sub

End Class
