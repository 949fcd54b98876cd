Option Explicit On
Option Strict On

Imports LANTAVIA.Libraries.EventLog
Imports LANTAVIA.Libraries.VirtDatabase
Imports MIDETRA.DTM.Model.DataModel

''' <summary>
''' Example of part 005: builds a small model database and its main tree, resolves the language
''' table of an LCID through CRemoteLoader and checks an access class for two user levels.
''' Arguments: [LCID] [access class] [user level] [user level], e.g. 1036 0x05 0 1.
''' </summary>
Module Program

    ''' <summary>
    ''' Prints what the code traces.
    ''' </summary>
    Private Class CConsoleLog
        Implements IEventLog
        Public Sub Report(ByVal aEventMsg As CEventMessage) Implements IEventLog.Report
            Console.WriteLine("  log {0}: {1}", aEventMsg.Level, aEventMsg.Text)
        End Sub
    End Class

    Function Main(ByVal astrArgs As String()) As Integer
        Dim nLCID As Integer = If(astrArgs.Length > 0, Integer.Parse(astrArgs(0)), 1033)
        Dim strClass As String = If(astrArgs.Length > 1, astrArgs(1), "0x05")
        Dim nLevels As Integer() = {If(astrArgs.Length > 2, Integer.Parse(astrArgs(2)), 0), _
                                    If(astrArgs.Length > 3, Integer.Parse(astrArgs(3)), 1)}

        ' A model database with two folders and three parameters.
        Dim objDb As New CTrovisDatabase()
        Dim objTable As New CTrovisTable()
        objTable.[New](CMainDirectoryTable.MAINDIRECTORY, {"ID", "Name"})
        objTable.AddRow({"1", "Device"})
        objTable.AddRow({"2", "Process"})
        objDb.AddTable(objTable)
        objTable = New CTrovisTable()
        objTable.[New](CMainParameterTable.MAINPARAMETER, {"ID", "Name"})
        objTable.AddRow({"3", "PV"})
        objTable.AddRow({"4", "SV"})
        objTable.AddRow({"5", "MODE"})
        objDb.AddTable(objTable)

        Dim objDir As New CMainDirectoryTable()
        Dim objPar As New CMainParameterTable()
        objDir.Open(objDb)
        objPar.Open(objDb)
        Dim objTree As CMainTreeTable = CMainTreeTable.Create(objDb, objDir, objPar)
        Console.WriteLine("Main tree {0}: {1} rows (ID, parent ID, item ID, from table)", CMainTreeTable.MAINTREE, objTree.RowCount)
        For nRow As Integer = 0 To objTree.RowCount - 1
            Console.WriteLine("  {0,-3} {1,-3} {2,-3} {3}", objTree.GetItemString(nRow, "ID"), objTree.GetItemString(nRow, "Parent ID"), _
                objTree.GetItemString(nRow, "Item ID"), objTree.GetItemString(nRow, "From Table"))
        Next

        ' The language of the LCID, through a function that CRemoteLoader finds by name.
        Dim objLoader As New CRemoteLoader(New CConsoleLog())
        Dim objAssembly As System.Reflection.Assembly = objLoader.LoadAssembly("MIDETRA.DTM.Model.DataModel")
        Dim objArgs As Object() = {nLCID}
        Dim objMethod As System.Reflection.MethodInfo = objLoader.GetInvokeMethode(objAssembly, _
            "CDictionaryDesc.LCIDToThreeLetterISO", objArgs, {TypeCode.String})
        Dim objLanguage As Object = Nothing
        If objMethod Is Nothing OrElse Not objLoader.InvokeFunction(objMethod, objArgs, objLanguage) Then Return 1
        Console.WriteLine("CRemoteLoader: {0}({1}) = {2}", objMethod.Name, nLCID, objLanguage)

        Dim objDesc As New CDictionaryDesc("ff45dd02", "app", nLCID)
        objDesc.Open(CStr(objLanguage))
        Console.WriteLine("Language tables: {0}, {1} (table name {2})", objDesc.GetTableId(0), objDesc.GetTableId(1), objDesc.GetTableName(0))

        Dim objAccess As New CAccessProperty(strClass, False)
        For Each nLevel As Integer In nLevels
            Console.WriteLine("Access class {0}, user level {1}: {2}", strClass, nLevel, _
                If(objAccess.IsGranted(nLevel), "granted", "denied"))
        Next
        Return 0
    End Function

End Module
