Option Strict On
Option Explicit On

Imports System.IO
Imports System.Xml
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.DataModel

Namespace FDT.Runtime

    ''' <summary>
    ''' Run-time context of one DTM instance: its data model, XML forms, run-time dictionary, model
    ''' database and the tracer of the host that receives logged errors and traces.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Class CRTContext

        Public Const DICTIONARY_FILE As String = "RuntimeDictionary.xml"
        Public Const MODEL_DATABASE_FILE As String = "ModelDatabase.xml"

        Private m_Tracer As ITracer
        Private m_SystemTag As String = String.Empty
        Private m_XmlHelpers As CRTXmlHelpers
        Private m_DataModel As IRTDataModel = Nothing
        Private m_ModelDatabase As CTrovisModelDatabase = Nothing
        Private m_Dictionary As New Dictionary(Of String, String)

        ''' <summary>
        ''' Reads the run-time dictionary, the XML forms and the model database from the
        ''' installation folder.
        ''' </summary>
        Public Sub New(ByVal astrInstallPath As String, ByVal aTracer As ITracer)
            m_Tracer = aTracer
            m_XmlHelpers = New CRTXmlHelpers(Path.Combine(astrInstallPath, CRTXmlHelpers.FORMS_FOLDER))
            Dim doc As New XmlDocument()
            doc.Load(Path.Combine(astrInstallPath, DICTIONARY_FILE))
            For Each node As XmlElement In doc.DocumentElement.GetElementsByTagName("Text")
                m_Dictionary(node.GetAttribute("key")) = node.InnerText
            Next
            m_ModelDatabase = CTrovisModelDatabase.Load(Path.Combine(astrInstallPath, MODEL_DATABASE_FILE))
        End Sub

        ''' <summary>The system tag that the frame gave the DTM instance; the connect request carries it.</summary>
        Public Property SystemTag() As String
            Get
                Return m_SystemTag
            End Get
            Set(ByVal Value As String)
                m_SystemTag = Value
            End Set
        End Property

        Public Property DataModel() As IRTDataModel
            Get
                Return m_DataModel
            End Get
            Set(ByVal Value As IRTDataModel)
                m_DataModel = Value
            End Set
        End Property

        Public ReadOnly Property XmlHelpers() As CRTXmlHelpers
            Get
                Return m_XmlHelpers
            End Get
        End Property

        Public ReadOnly Property Tracer() As ITracer
            Get
                Return m_Tracer
            End Get
        End Property

        ''' <summary>The DTM's model database of the device.</summary>
        Public ReadOnly Property ModelDatabase() As CTrovisModelDatabase
            Get
                Return m_ModelDatabase
            End Get
        End Property

        ''' <summary>Hands an error message on to the host's tracer.</summary>
        Public Sub LogErrorMessage(ByVal astrMessage As String)
            m_Tracer.ReportMessage(astrMessage, ITracer.RTSeverity.Error)
        End Sub

        ''' <summary>Text of the run-time dictionary; an unknown key gives the key itself.</summary>
        Public Function GetRuntimeDictionaryMessage(ByVal astrKey As String) As String
            Dim strText As String = Nothing
            If m_Dictionary.TryGetValue(astrKey, strText) Then Return strText
            Return astrKey
        End Function

        ''' <summary>
        ''' True where both strings are the same GUID, whatever the case and braces; strings that
        ''' are no GUIDs match when equal but for case.
        ''' </summary>
        Public Shared Function GuidStringsMatch(ByVal astrGuid1 As String, ByVal astrGuid2 As String) As Boolean
            Dim guid1 As Guid
            Dim guid2 As Guid
            If Guid.TryParse(astrGuid1, guid1) AndAlso Guid.TryParse(astrGuid2, guid2) Then Return guid1 = guid2
            Return String.Equals(astrGuid1, astrGuid2, StringComparison.OrdinalIgnoreCase)
        End Function

    End Class

End Namespace
