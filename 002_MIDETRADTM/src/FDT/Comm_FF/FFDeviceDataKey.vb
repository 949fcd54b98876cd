Option Explicit On
Option Strict On

Namespace FDT.Comm_FF
Public Enum FFDeviceDataKey As Integer
  ' Protocol specific DeviceDataKeys from 100-1999
  ' Don't change, as they already used!
  VirtualFieldDeviceTag = 100
  ''' <summary>
  ''' Members count up implicitly (101 to 103), so add new keys only at the end.
  ''' </summary>
  PhysicalFieldDeviceTag
  FieldDeviceSelector
  DeviceId
End Enum 'FFDeviceDataKey
End Namespace
