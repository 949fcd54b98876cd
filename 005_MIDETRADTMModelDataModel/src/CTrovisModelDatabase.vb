Option Explicit On
Option Strict On

Imports System.Xml
Imports LANTAVIA.Libraries.VirtDatabase

''' <summary>
''' The DTM's model database of its device, read from the data file shipped with the DTM:
''' &lt;ModelDatabase&gt;&lt;Table name=".." columns="A;B"&gt;&lt;Row&gt;&lt;Item&gt;..&lt;/Item&gt;..&lt;/Row&gt;..
''' </summary>
Public Class CTrovisModelDatabase

    Private m_Database As New CTrovisDatabase()
    Private m_strFileName As String = String.Empty

    Public Shared Function Load(ByVal astrFileName As String) As CTrovisModelDatabase
        Dim objModelDatabase As New CTrovisModelDatabase()
        objModelDatabase.m_strFileName = astrFileName
        Dim doc As New XmlDocument()
        doc.Load(astrFileName)
        For Each tableNode As XmlElement In doc.DocumentElement.SelectNodes("Table")
            Dim objTable As New CTrovisTable()
            objTable.[New](tableNode.GetAttribute("name"), tableNode.GetAttribute("columns").Split(";"c))
            For Each rowNode As XmlElement In tableNode.SelectNodes("Row")
                Dim strItems As New List(Of String)
                For Each itemNode As XmlElement In rowNode.SelectNodes("Item")
                    strItems.Add(itemNode.InnerText)
                Next
                objTable.AddRow(strItems.ToArray())
            Next
            objModelDatabase.m_Database.AddTable(objTable)
        Next
        Return objModelDatabase
    End Function

    Public ReadOnly Property Database() As CTrovisDatabase
        Get
            Return m_Database
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return m_strFileName
        End Get
    End Property

    ''' <summary>
    ''' The items of a column of a table, none where the table is missing.
    ''' </summary>
    Public Function GetColumn(ByVal astrTable As String, ByVal astrColumn As String) As List(Of String)
        Dim strItems As New List(Of String)
        Dim objTable As New CTrovisTable()
        If objTable.TryOpen(m_Database, astrTable) Then
            For nRow As Integer = 0 To objTable.RowCount - 1
                strItems.Add(objTable.GetItemString(nRow, astrColumn))
            Next
        End If
        Return strItems
    End Function

    ''' <summary>
    ''' The Value of the parameter "TABLE.NAME": the row of that table whose Name is NAME;
    ''' Nothing where there is none.
    ''' </summary>
    Public Function GetParameter(ByVal astrParamName As String) As String
        Dim nDot As Integer = astrParamName.IndexOf("."c)
        Dim objTable As New CTrovisTable()
        If nDot < 0 OrElse Not objTable.TryOpen(m_Database, astrParamName.Substring(0, nDot)) Then Return Nothing
        For nRow As Integer = 0 To objTable.RowCount - 1
            If objTable.GetItemString(nRow, "Name") = astrParamName.Substring(nDot + 1) Then Return objTable.GetItemString(nRow, "Value")
        Next
        Return Nothing
    End Function

End Class
