Imports MIDETRA.DTM.PrivateFunctions

Namespace Global.JALDETO.GUI

    ''' <summary>
    ''' Texts of the plug-in's panels and messages. Each dictionary file is
    ''' AppPath\Dictionary\name.xml: one Entry element a key, one attribute a language, e.g.
    ''' &lt;Entry Key="btn_Write" eng="Write"/&gt;. A language a key has no text for falls back to
    ''' English; an unknown key gives itself.
    ''' </summary>
    Public Class CJaldetoPrivateGUITranslator
        Private Const C_DefaultLanguage As String = "eng"

        Private m_AppEnvironment As IAppEnvironment
        Private m_DictionaryFiles As New List(Of String)
        Private m_Entries As New Dictionary(Of String, String)

        Public Sub New(ByVal a_env As IAppEnvironment)
            m_AppEnvironment = a_env
        End Sub

        ''' <summary>
        ''' Adds a dictionary by name; it is read by the next RunTranslation.
        ''' </summary>
        Public Sub AddDictionaryFile(ByVal a_FileName As String)
            If Not m_DictionaryFiles.Contains(a_FileName) Then m_DictionaryFiles.Add(a_FileName)
        End Sub

        ''' <summary>
        ''' Reads the texts of every added dictionary in the given language; a later file's key
        ''' replaces an earlier one's.
        ''' </summary>
        Public Sub RunTranslation(ByVal a_lng As String)
            m_Entries.Clear()
            For Each l_File As String In m_DictionaryFiles
                Dim l_Doc As New System.Xml.XmlDocument
                l_Doc.Load(System.IO.Path.Combine(m_AppEnvironment.AppPath, "Dictionary", l_File & ".xml"))
                For Each l_Entry As System.Xml.XmlElement In l_Doc.DocumentElement.SelectNodes("Entry")
                    Dim l_Text As String = l_Entry.GetAttribute(a_lng)
                    If l_Text = "" Then l_Text = l_Entry.GetAttribute(C_DefaultLanguage)
                    m_Entries(l_Entry.GetAttribute("Key")) = l_Text
                Next
            Next
        End Sub

        Public Function GetEntry(ByVal a_Key As String) As String
            Dim l_Text As String = Nothing
            If m_Entries.TryGetValue(a_Key, l_Text) Then Return l_Text
            Return a_Key
        End Function

    End Class

End Namespace
