Option Strict On
Option Explicit On

Imports System.IO
Imports System.Xml

Namespace FDT.Runtime

    ''' <summary>
    ''' XML forms of the requests and reading of XML documents. A form is an XML file in the
    ''' forms folder whose values are tags written %name%; an attribute of a form is filled or
    ''' dropped by its name.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Class CRTXmlHelpers

        Public Const FORMS_FOLDER As String = "XmlForms"

        Private m_strFormsFolder As String

        Public Sub New(ByVal astrFormsFolder As String)
            m_strFormsFolder = astrFormsFolder
        End Sub

        ''' <summary>
        ''' Text of the form astrFormName.xml, from astrFolder or, when Nothing, the forms folder.
        ''' A missing form throws where abRequired, else gives "".
        ''' </summary>
        Public Function GetInstanceXMLForm(ByVal astrFormName As String, ByVal abRequired As Boolean, ByVal astrFolder As String) As String
            Dim strFile As String = Path.Combine(If(astrFolder, m_strFormsFolder), astrFormName & ".xml")
            If Not File.Exists(strFile) Then
                If abRequired Then Throw New FileNotFoundException("XML form " & astrFormName & " not found.", strFile)
                Return String.Empty
            End If
            Return File.ReadAllText(strFile)
        End Function

        ''' <summary>
        ''' Writes aValue (bytes as hex text) escaped in place of %astrTag%, everywhere.
        ''' </summary>
        Public Sub ReplaceXMLFormTag(ByRef astrXml As String, ByVal astrTag As String, ByVal aValue As Object, ByVal abAll As Boolean)
            Dim strValue As String
            If TypeOf aValue Is Byte() Then
                strValue = CRTConvStr.ByteArrayToHexStr(DirectCast(aValue, Byte()))
            Else
                strValue = Convert.ToString(aValue, Globalization.CultureInfo.InvariantCulture)
            End If
            strValue = System.Security.SecurityElement.Escape(CRTConvStr.NothingToEmptyString(strValue))
            astrXml = astrXml.Replace("%" & astrTag & "%", strValue)
        End Sub

        ''' <summary>
        ''' Sets the attribute astrAttribute (e.g. fdt:systemTag) of the form to the escaped value,
        ''' or drops it where the value is empty.
        ''' </summary>
        Public Sub ProcessXMLFormTagAttribute(ByRef astrXml As String, ByVal astrAttribute As String, ByVal astrValue As String)
            Dim nStart As Integer = astrXml.IndexOf(" " & astrAttribute & "=""", StringComparison.Ordinal)
            If nStart < 0 Then Return
            Dim nValue As Integer = nStart + astrAttribute.Length + 3
            Dim nEnd As Integer = astrXml.IndexOf(""""c, nValue)
            If CRTConvStr.NothingToEmptyString(astrValue) = "" Then
                astrXml = astrXml.Substring(0, nStart) & astrXml.Substring(nEnd + 1)
            Else
                astrXml = astrXml.Substring(0, nValue) & System.Security.SecurityElement.Escape(astrValue) & astrXml.Substring(nEnd)
            End If
        End Sub

        ''' <summary>
        ''' Cuts the element holding %astrTag% out of the form and gives it; anIndex is where it
        ''' stood, -1 (and "" given) where no element holds the tag.
        ''' </summary>
        Public Function ExtractXMLFormTaggedElement(ByRef astrXml As String, ByVal astrTag As String, ByRef anIndex As Integer) As String
            anIndex = -1
            Dim nTag As Integer = astrXml.IndexOf("%" & astrTag & "%", StringComparison.Ordinal)
            If nTag < 0 Then Return String.Empty
            Dim nStart As Integer = astrXml.LastIndexOf("<"c, nTag)
            Dim nNameEnd As Integer = astrXml.IndexOfAny(New Char() {" "c, "/"c, ">"c}, nStart)
            Dim strName As String = astrXml.Substring(nStart + 1, nNameEnd - nStart - 1)
            Dim nEnd As Integer = astrXml.IndexOf(">"c, nTag) + 1
            If astrXml(nEnd - 2) <> "/"c Then
                Dim strClose As String = "</" & strName & ">"
                nEnd = astrXml.IndexOf(strClose, nEnd, StringComparison.Ordinal) + strClose.Length
            End If
            Dim strElement As String = astrXml.Substring(nStart, nEnd - nStart)
            astrXml = astrXml.Remove(nStart, nEnd - nStart)
            anIndex = nStart
            Return strElement
        End Function

        Public Function CreateDocFromXML(ByVal astrXml As String, ByVal abPreserveWhitespace As Boolean) As XmlDocument
            Dim doc As New XmlDocument()
            doc.PreserveWhitespace = abPreserveWhitespace
            doc.LoadXml(astrXml)
            Return doc
        End Function

        ''' <summary>
        ''' Value of the attribute astrName of aNode; a prefix (fdt:, fftypes:, ...) stands for the
        ''' namespace it is declared for in the document. A missing attribute throws where
        ''' abRequired, else gives astrDefault.
        ''' </summary>
        Public Function ReadAttribute(ByVal astrName As String, ByVal aNode As XmlNode, ByVal astrDefault As String, ByVal abRequired As Boolean) As String
            Dim attribute As XmlAttribute = Nothing
            If aNode IsNot Nothing AndAlso aNode.Attributes IsNot Nothing Then
                Dim nColon As Integer = astrName.IndexOf(":"c)
                If nColon < 0 Then
                    attribute = aNode.Attributes(astrName, String.Empty)
                Else
                    Dim strNamespace As String = aNode.GetNamespaceOfPrefix(astrName.Substring(0, nColon))
                    attribute = aNode.Attributes(astrName.Substring(nColon + 1), strNamespace)
                End If
            End If
            If attribute Is Nothing Then
                If abRequired Then Throw New XmlException("Attribute '" & astrName & "' missing in '" & If(aNode Is Nothing, "", aNode.Name) & "'.")
                Return astrDefault
            End If
            Return attribute.Value
        End Function

        ''' <summary>
        ''' The element at astrPath below aNode: steps separated by "/", a prefixed step matching
        ''' that namespace, a plain step any namespace.
        ''' A missing element throws where abRequired, else gives Nothing.
        ''' </summary>
        Public Function SelectSingleNode(ByVal aNode As XmlNode, ByVal astrPath As String, ByVal abRequired As Boolean, ByVal aNsMgr As XmlNamespaceManager) As XmlNode
            Dim node As XmlNode = aNode
            For Each strStep As String In astrPath.Split("/"c)
                Dim strLocal As String = strStep
                Dim strNamespace As String = Nothing
                Dim nColon As Integer = strStep.IndexOf(":"c)
                If nColon >= 0 Then
                    strLocal = strStep.Substring(nColon + 1)
                    strNamespace = node.GetNamespaceOfPrefix(strStep.Substring(0, nColon))
                End If
                Dim found As XmlNode = Nothing
                For Each child As XmlNode In node.ChildNodes
                    If child.NodeType = XmlNodeType.Element AndAlso child.LocalName = strLocal AndAlso _
                       (strNamespace Is Nothing OrElse child.NamespaceURI = strNamespace) Then
                        found = child
                        Exit For
                    End If
                Next
                node = found
                If node Is Nothing Then Exit For
            Next
            If node Is Nothing AndAlso abRequired Then Throw New XmlException("Element '" & astrPath & "' missing in '" & aNode.Name & "'.")
            Return node
        End Function

    End Class

End Namespace
