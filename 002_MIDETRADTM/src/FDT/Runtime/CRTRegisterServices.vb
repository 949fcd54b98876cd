Option Explicit On
Option Strict On

Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Namespace FDT.Runtime

    ''' <summary>FDT registration of a DTM class: its class id, ProgId, the FDT DTM category and the supported protocol id under HKEY_CLASSES_ROOT.</summary>
    <ComVisible(False)> _
    Public Class CRTRegisterServices

        ''' <summary>Communication protocols a DTM class can be registered for.</summary>
        Public Enum RTCommProtocolId
            CPId_FF_H1
        End Enum

        ' FDT component category of a DTM
        Private Const CATID_FDT_DTM As String = "{036D1490-387B-11D4-86E1-00E0987270B9}"
        ' FDT protocol ids, in the order of RTCommProtocolId
        Private Shared ReadOnly m_ProtocolIds As String() = {"{036D1691-387B-11D4-86E1-00E0987270B9}"}

        Private Const IMPLEMENTED_CATEGORIES As String = "Implemented Categories"

        ''' <summary>Writes the class key (name, ProgId, DTM category, protocol id) and the ProgId key of aType.</summary>
        Public Shared Sub Register(ByVal aType As Type, ByVal aProtocolId As RTCommProtocolId)
            Dim strClassId As String = aType.GUID.ToString("B").ToUpperInvariant()
            Dim strProgId As String = Marshal.GenerateProgIdForType(aType)

            Using classKey As RegistryKey = Registry.ClassesRoot.CreateSubKey("CLSID\" & strClassId)
                classKey.SetValue("", aType.FullName)
                Using progIdKey As RegistryKey = classKey.CreateSubKey("ProgId")
                    progIdKey.SetValue("", strProgId)
                End Using
                Using categoriesKey As RegistryKey = classKey.CreateSubKey(IMPLEMENTED_CATEGORIES)
                    categoriesKey.CreateSubKey(CATID_FDT_DTM).Close()
                    categoriesKey.CreateSubKey(m_ProtocolIds(aProtocolId)).Close()
                End Using
            End Using
            Using progIdKey As RegistryKey = Registry.ClassesRoot.CreateSubKey(strProgId & "\CLSID")
                progIdKey.SetValue("", strClassId)
            End Using
        End Sub 'Register

        ''' <summary>Removes the keys that Register wrote for aType.</summary>
        Public Shared Sub Unregister(ByVal aType As Type)
            Registry.ClassesRoot.DeleteSubKeyTree("CLSID\" & aType.GUID.ToString("B").ToUpperInvariant(), False)
            Registry.ClassesRoot.DeleteSubKeyTree(Marshal.GenerateProgIdForType(aType), False)
        End Sub 'Unregister

    End Class

End Namespace
