Option Strict On
Option Explicit On

Namespace FDT.Runtime

    ''' <summary>
    ''' Data model of a DTM instance as the run-time sees it: the device data by key.
    ''' </summary>
    Public Interface IRTDataModel

        ''' <summary>
        ''' Generic keys lie below 100; the FF H1 keys are those of FFDeviceDataKey.
        ''' </summary>
        Enum RTDeviceDataKey
            NodeName = 1
            NodeId = 2
            DeviceDbKey = 3
            VfdTag = Global.MIDETRA.DTM.FDT.Comm_FF.FFDeviceDataKey.VirtualFieldDeviceTag
            PDTag = Global.MIDETRA.DTM.FDT.Comm_FF.FFDeviceDataKey.PhysicalFieldDeviceTag
            Selector = Global.MIDETRA.DTM.FDT.Comm_FF.FFDeviceDataKey.FieldDeviceSelector
            DeviceId = Global.MIDETRA.DTM.FDT.Comm_FF.FFDeviceDataKey.DeviceId
        End Enum

        Default Property DeviceData(ByVal aKey As RTDeviceDataKey) As Object

    End Interface

End Namespace
