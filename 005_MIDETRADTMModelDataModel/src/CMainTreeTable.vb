' Creates or opens the main tree table, which places the first main directory entry at its root
' and every main parameter entry beneath it. It also describes language tables by file name and
' language. Create first tries to open an existing table and returns it unchanged. Only when that
' fails does it build the columns, number the rows from a unique ID and add the finished table to
' the database. CDictionaryDesc keeps a default language from its constructor and a current
' language set by Open and cleared by Close.
Option Strict On
Option Explicit On

Imports LANTAVIA.Libraries.VirtDatabase

#Region "CMainTreeTable"

Public Class CMainTreeTable
    Inherits CTrovisTreeTable

    Public Const MAINTREE As String = "_MAINTREE"
    ''' <summary>
    ''' Column order of the tree table; the rows built in Create fill these five positions in this
    ''' order and leave SortID empty.
    ''' </summary>
    Private Shared m_gTableCols As String() = {"ID", "SortID", "Parent ID", "Item ID", "From Table"}

    Sub New()
        MyBase.New()
    End Sub

    Public Function Open(ByVal aDatabase As CTrovisDatabase) As Boolean
        Return MyBase.TryOpen(aDatabase, MAINTREE)
    End Function

    Public Shared Function Create(ByVal aDatabase As CTrovisDatabase, ByVal aMainDirTable As CMainDirectoryTable, _
            ByVal aMainParamTable As CMainParameterTable) As CMainTreeTable
        Dim strLastID As String
        Dim nID As Integer

        If aMainDirTable Is Nothing OrElse aMainParamTable Is Nothing Then Return Nothing

        Dim objTreeTable As CMainTreeTable = New CMainTreeTable()
        ' An existing tree table is returned as it is, so its rows are not rebuilt or checked
        ' against the given directory and parameter tables.
        If objTreeTable.TryOpen(aDatabase, MAINTREE) Then Return objTreeTable

        Dim objNewTreeTable As CTrovisTreeTable = New CTrovisTreeTable()
        ' This second table is opened only so GetUniqueID can take the starting ID from it; if it
        ' cannot be opened, no tree table is created.
        If Not objNewTreeTable.Open(aDatabase) Then Return Nothing

        If Not objTreeTable.[New](MAINTREE, m_gTableCols) Then Return Nothing

        strLastID = CTrovisTable.GetUniqueID(objNewTreeTable)
        ' GetUniqueID must return a whole number here, or Integer.Parse throws. With "10", the
        ' directory row gets ID 10 and the parameter rows get 11, 12 and so on.
        nID = Integer.Parse(strLastID) + 1
        Dim strRow As String() = _
            New String(4) {strLastID, String.Empty, String.Empty, aMainDirTable.GetID(0), "_MAINDIRECTORY"}
        ' Each row gets its own copy of strRow, so later changes to strRow do not reach rows that
        ' were already added.
        objTreeTable.AddRow(CType(strRow.Clone(), String()))
        ' Every parameter row takes the root row's ID as its parent.
        strRow(2) = strLastID
        strRow(4) = "_MAINPARAMETER"
        For nIndex As Integer = 0 To aMainParamTable.RowCount - 1
            strRow(0) = (nID + nIndex).ToString()
            strRow(3) = aMainParamTable.GetID(nIndex)
            objTreeTable.AddRow(CType(strRow.Clone(), String()))
        Next

        ' The table is added to the database only once all its rows are in place.
        aDatabase.AddTable(objTreeTable)
        Return objTreeTable
    End Function

End Class

#End Region

Public Class CDictionaryDesc
    Inherits LANTAVIA.Libraries.Core.CLanguageDesc

    Private Const DEFAULTLANGUAGE As String = "deu"
    Private m_strDefaulLanguageId As String = DEFAULTLANGUAGE
    Private m_strLanguageId As String = String.Empty
    Private m_Database As CTrovisDatabase = Nothing
    Private m_strTableFiles As String() = Nothing

    Public Sub New(ByVal astrDeviceFile As String, ByVal astrAppFile As String, ByVal anLCID As Integer)
        m_strTableFiles = New String() {astrDeviceFile, astrAppFile}
        ' An LCID with no known culture falls back to "deu" through LCIDToThreeLetterISO.
        m_strDefaulLanguageId = LCIDToThreeLetterISO(anLCID)
    End Sub

    Public Sub New(ByVal astrLangFile As String, ByVal astrLanguageId As String)
        m_strTableFiles = New String() {astrLangFile}
        m_strDefaulLanguageId = astrLanguageId
    End Sub

    Public Shared Function LCIDToThreeLetterISO(ByVal anLCID As Integer) As String
        Dim strLanguageName As String

        Try
            Dim objCulture As System.Globalization.CultureInfo = New System.Globalization.CultureInfo(anLCID)
            strLanguageName = objCulture.ThreeLetterISOLanguageName
        Catch exc As Exception
            Dim strMsg As String
            strMsg = String.Format("ThreeLetterISO for LCID {0} not found using '{1}' instead", anLCID, DEFAULTLANGUAGE)
            LANTAVIA.Libraries.EventLog.CTraceLog.TraceWarning(strMsg)
            strLanguageName = DEFAULTLANGUAGE
        End Try
        Return strLanguageName
    End Function

    Public Property Database() As CTrovisDatabase
        Get
            Return m_Database
        End Get
        Set(ByVal Value As CTrovisDatabase)
            m_Database = Value
        End Set
    End Property

    Public Overrides Sub Close()
        m_strLanguageId = String.Empty
    End Sub

    Public Overrides Function Open(ByVal astrLanguageId As String) As Boolean
        m_strLanguageId = astrLanguageId
        ' The language id is stored even when it is empty, but only a non-empty id counts as
        ' opened.
        Return astrLanguageId <> String.Empty
    End Function

    Public Overrides ReadOnly Property DefaultLanguageId() As String
        Get
            Return Me.m_strDefaulLanguageId
        End Get
    End Property

    Public Overrides ReadOnly Property LanguageId() As String
        Get
            Return m_strLanguageId
        End Get
    End Property

    Public Overrides ReadOnly Property TableCount() As Integer
        Get
            Return m_strTableFiles.Length
        End Get
    End Property

    Public Overrides Function GetTableId(ByVal anIndex As Integer) As String
        If anIndex >= m_strTableFiles.Length Then Return String.Empty
        ' Joins the file name and the current language, so "dev" with "eng" gives "dev_eng"; after
        ' Close the id ends in a bare underscore.
        Return m_strTableFiles(anIndex) & "_" & m_strLanguageId
    End Function

    Public Overrides Function GetTableName(ByVal anIndex As Integer) As String
        If anIndex >= m_strTableFiles.Length Then Return String.Empty
        ' Every listed file maps to the same table name; only the ids differ by file and language.
        Return "_LANGUAGE"
    End Function

End Class
