Option Explicit On
Option Strict On

Imports Xunit
Imports LANTAVIA.Libraries.EventLog
Imports LANTAVIA.Libraries.ProcessModel
Imports LANTAVIA.Libraries.VirtDatabase
Imports MIDETRA.DTM.Model.DataModel
Imports MIDETRA.DTM.PrivateFunctions

''' <summary>
''' Main tree, language tables, remote functions, access rights and function arguments.
''' </summary>
Public Class DataModelTests

    ''' <summary>
    ''' Collects what the code traces.
    ''' </summary>
    Private Class CEventRecorder
        Implements IEventLog
        ''' <summary>
        ''' Public so that the tests can count and read the traced messages in order.
        ''' </summary>
        Public m_Messages As New List(Of CEventMessage)
        Public Sub Report(ByVal aEventMsg As CEventMessage) Implements IEventLog.Report
            m_Messages.Add(aEventMsg)
        End Sub
    End Class

    ''' <summary>
    ''' Fails the test at once if the table cannot be created with these columns; the rows are then
    ''' added in the order given.
    ''' </summary>
    Private Shared Function AddTable(ByVal aDatabase As CTrovisDatabase, ByVal astrName As String, _
            ByVal astrColumns As String(), ParamArray ByVal astrRows As String()()) As CTrovisTable
        Dim objTable As New CTrovisTable()
        Assert.True(objTable.[New](astrName, astrColumns))
        For Each strRow As String() In astrRows
            objTable.AddRow(strRow)
        Next
        aDatabase.AddTable(objTable)
        Return objTable
    End Function

    ''' <summary>
    ''' Joins five columns with "|", so an empty column shows as adjacent separators, as in
    ''' "6|||1|_MAINDIRECTORY" (no SortID, no parent).
    ''' </summary>
    Private Shared Function Row(ByVal objTable As CTrovisTable, ByVal anRow As Integer) As String
        Return String.Join("|", objTable.GetItemString(anRow, "ID"), objTable.GetItemString(anRow, "SortID"), _
            objTable.GetItemString(anRow, "Parent ID"), objTable.GetItemString(anRow, "Item ID"), _
            objTable.GetItemString(anRow, "From Table"))
    End Function

    <Fact>
    Public Sub MainTree_IsBuiltOverDirectoryAndParameters_ThenOpened()
        Dim objDb As New CTrovisDatabase()
        AddTable(objDb, "_MAINDIRECTORY", {"ID", "Name"}, {"1", "Device"}, {"2", "Process"})
        Dim objParams As CTrovisTable = AddTable(objDb, "_MAINPARAMETER", {"ID", "Name"}, {"3", "PV"}, {"4", "SV"}, {"5", "MODE"})
        Dim objDir As New CMainDirectoryTable()
        Dim objPar As New CMainParameterTable()
        Assert.True(objDir.Open(objDb))
        Assert.True(objPar.Open(objDb))

        Dim objTree As CMainTreeTable = CMainTreeTable.Create(objDb, objDir, objPar)
        ' Four rows: one for directory item 1 (ID 6) and three for the parameters under parent 6.
        Assert.Equal(4, objTree.RowCount)
        ' IDs follow the greatest ID of the database.
        Assert.Equal("6|||1|_MAINDIRECTORY", Row(objTree, 0))
        Assert.Equal("7||6|3|_MAINPARAMETER", Row(objTree, 1))
        Assert.Equal("9||6|5|_MAINPARAMETER", Row(objTree, 3))

        ' The tree is stored: a later Create opens it and doesn't add the new parameter.
        objParams.AddRow({"10", "TEMP"})
        ' A second Create finds the stored tree and opens it instead of rebuilding it, so
        ' parameter 10 does not appear and the row count stays 4.
        Dim objAgain As CMainTreeTable = CMainTreeTable.Create(objDb, objDir, objPar)
        Assert.Equal(4, objAgain.RowCount)
        Assert.Equal("9||6|5|_MAINPARAMETER", Row(objAgain, 3))
        ' A fresh CMainTreeTable can open the tree that Create stored.
        Assert.True(New CMainTreeTable().Open(objDb))

        ' A missing source table gives Nothing.
        Assert.Null(CMainTreeTable.Create(New CTrovisDatabase(), Nothing, objPar))
        Assert.Null(CMainTreeTable.Create(New CTrovisDatabase(), objDir, Nothing))
    End Sub

    <Fact>
    Public Sub Dictionary_MapsLcidAndNamesTablesPerLanguage()
        Assert.Equal("eng", CDictionaryDesc.LCIDToThreeLetterISO(1033))
        ' As asserted here, the LCID -5 gives "deu".
        Assert.Equal("deu", CDictionaryDesc.LCIDToThreeLetterISO(-5))

        Dim objDesc As New CDictionaryDesc("dev", "app", 1033)
        Assert.Equal("eng", objDesc.DefaultLanguageId)
        Assert.Equal(2, objDesc.TableCount)
        ' Opening a language names each table as its prefix, an underscore and the language code:
        ' "dev_fra", "app_fra".
        Assert.True(objDesc.Open("fra"))
        Assert.Equal("dev_fra", objDesc.GetTableId(0))
        Assert.Equal("app_fra", objDesc.GetTableId(1))
        Assert.Equal("_LANGUAGE", objDesc.GetTableName(1))
        ' An index past the two tables gives empty texts rather than an exception.
        Assert.Equal(String.Empty, objDesc.GetTableId(2))
        Assert.Equal(String.Empty, objDesc.GetTableName(2))

        objDesc.Close()
        ' After Close the language part is gone and only the prefix and underscore remain; opening
        ' with an empty language fails.
        Assert.Equal("dev_", objDesc.GetTableId(0))
        Assert.False(objDesc.Open(String.Empty))
    End Sub

    <Fact>
    Public Sub RemoteLoader_FindsAndInvokesFunction()
        Dim objLog As New CEventRecorder()
        Dim objLoader As New CRemoteLoader(objLog)
        Dim objAssembly As System.Reflection.Assembly = objLoader.LoadAssembly("MIDETRA.DTM.Model.DataModel")
        Dim strFunc As String = "MIDETRA.DTM.Model.DataModel.CDictionaryDesc.LCIDToThreeLetterISO"

        ' The full name, namespace included, is accepted here; the return-type filter asks for a
        ' String result.
        Dim objMethod As System.Reflection.MethodInfo = objLoader.GetInvokeMethode(objAssembly, strFunc, New Object() {1033}, {TypeCode.String})
        Dim objRes As Object = Nothing
        Assert.True(objLoader.InvokeFunction(objMethod, New Object() {1033}, objRes))
        Assert.Equal("eng", objRes)
        Dim eType As TypeCode
        ' The same function is also found by its name below the namespace.
        Assert.True(objLoader.GetMethodeReturnType(objAssembly, "CDictionaryDesc.LCIDToThreeLetterISO", eType))
        Assert.Equal(TypeCode.String, eType)
        ' arguments that are all Nothing, and an instance method on a new object of its class
        For Each objArgs As Object() In {New Object() {Nothing, Nothing}, New Object() {1}}
            objRes = Nothing
            objMethod = objLoader.GetInvokeMethode(objAssembly, "CAccessProperty.IsGranted", objArgs, Nothing)
            Assert.True(objLoader.InvokeFunction(objMethod, objArgs, objRes))
            Assert.Equal(True, objRes)
        Next
        ' Successful lookups and calls trace nothing.
        Assert.Empty(objLog.m_Messages)
    End Sub

    <Fact>
    Public Sub RemoteLoader_TracesFailures()
        Dim objLog As New CEventRecorder()
        Dim objLoader As New CRemoteLoader(objLog)
        Dim objAssembly As System.Reflection.Assembly = objLoader.LoadAssembly("MIDETRA.DTM.Model.DataModel")
        Dim strFunc As String = "CDictionaryDesc.LCIDToThreeLetterISO"

        ' An unknown assembly.
        Assert.Null(objLoader.LoadAssembly("No.Such.Assembly"))
        ' A failed assembly load traces exactly one message.
        Assert.Single(objLog.m_Messages)
        ' A wrong class, a wrong parameter count and a wrong return type are "not found".
        Assert.Null(objLoader.GetInvokeMethode(objAssembly, "CRemoteLoader.LCIDToThreeLetterISO", New Object() {1033}, Nothing))
        Assert.Null(objLoader.GetInvokeMethode(objAssembly, strFunc, New Object() {1033, 1}, Nothing))
        Assert.Null(objLoader.GetInvokeMethode(objAssembly, strFunc, New Object() {1033}, {TypeCode.Int32}))
        ' Each of the three lookups traces its own message, so the fourth message (index 3) is the
        ' last "not found".
        Assert.Equal(4, objLog.m_Messages.Count)
        Assert.Contains("not found", objLog.m_Messages(3).Text)
        ' A wrong argument type is traced by itself.
        Assert.Null(objLoader.GetInvokeMethode(objAssembly, strFunc, New Object() {"1033"}, Nothing))
        ' A String where an Integer is expected is reported as an incompatible type, not as "not
        ' found".
        Assert.Contains("incompatible type", objLog.m_Messages(4).Text)
        Assert.Equal(5, objLog.m_Messages.Count)
        Dim eType As TypeCode
        Assert.False(objLoader.GetMethodeReturnType(objAssembly, "CDictionaryDesc.NoSuchFunction", eType))

        ' A function that throws gives False and traces the exception.
        Dim objMethod As System.Reflection.MethodInfo = objLoader.GetInvokeMethode(objAssembly, _
            "CAccessProperty.IsGranted", New Object() {New CAccessProperty("x", False), 1}, Nothing)
        Dim objRes As Object = "kept"
        Assert.False(objLoader.InvokeFunction(objMethod, New Object() {New CAccessProperty("x", False), 1}, objRes))
        ' A failed invocation leaves the result variable exactly as it was before.
        Assert.Equal("kept", objRes)
        Assert.Equal(EventLogLevel.lgError, objLog.m_Messages(5).Level)
        ' An invocation that fails before the function runs is traced as well.
        Assert.False(objLoader.InvokeFunction(objMethod, New Object() {1}, objRes))
        Assert.Equal(7, objLog.m_Messages.Count)
    End Sub

    <Fact>
    Public Sub AccessProperty_GrantsByUserLevelBit()
        ' Class 0x05 is binary 101: levels 0 and 2 have their bits set and are granted, level 1 is
        ' not.
        Dim objProp As New CAccessProperty("0x05", False)
        Assert.True(objProp.IsGranted(0))
        Assert.False(objProp.IsGranted(1))
        Assert.True(objProp.IsGranted(2))
        ' IsDenied always answers the opposite of IsGranted for the same level.
        Assert.True(objProp.IsDenied(1))
        Assert.False(objProp.IsDenied(2))

        ' An empty class gives the flag; no dependency or no property grants all.
        Assert.True(New CAccessProperty(String.Empty, True).IsGranted(3))
        ' With an empty class the constructor's flag alone decides.
        Assert.False(New CAccessProperty(String.Empty, False).IsGranted(3))
        Assert.True(New CAccessProperty().IsGranted(7))
        Assert.True(CAccessProperty.IsGranted(Nothing, 7))
        ' The shared overload checks a given property the same way as its instance method: level 1
        ' is denied for 0x05.
        Assert.False(CAccessProperty.IsGranted(objProp, 1))
    End Sub

    <Fact>
    Public Sub AccessProperty_GrantsByUserLevelTable()
        ' User names map to levels; the class "8" has only bit 3 set, so "expert" (3) is granted
        ' and "operator" (1) is not.
        Dim objUsers As New CUserLevelTable(New Dictionary(Of String, Integer) From {{"operator", 1}, {"expert", 3}})
        Dim objProp As New CAccessProperty("8", False)
        Assert.True(objProp.IsGranted("expert", objUsers))
        Assert.False(objProp.IsGranted("operator", objUsers))
        ' A name missing from the table is never granted by a class with bits.
        Assert.False(objProp.IsGranted("nobody", objUsers))
        Assert.True(objProp.IsDenied("operator", objUsers))
        Assert.False(objProp.IsDenied("expert", objUsers))
        ' An empty class with the flag True, or no class at all, grants even a name the table does
        ' not know.
        Assert.True(New CAccessProperty(String.Empty, True).IsGranted("nobody", objUsers))
        Assert.True(New CAccessProperty().IsGranted("nobody", objUsers))
    End Sub

    <Fact>
    Public Sub ValueArgument_ShowsProcessValue()
        Dim objArg As IFunctionArgument = New CValueArgument(New CProcessValue(42.75))
        Assert.Equal(42.75, objArg.DoubleValue)
        ' 42.75 gives 43 as its integer value, while Value is whatever text the process value
        ' itself gives.
        Assert.Equal(43, objArg.IntValue)
        Assert.Equal(New CProcessValue(42.75).ToString(), objArg.Value)
        Assert.Equal("17", New CValueArgument(New CProcessValue(17)).Value)

        Dim objNone As New CValueArgument(Nothing)
        ' Without a process value the text is empty, the integer is 0, and Detach reports nothing
        ' pending.
        Assert.Equal(String.Empty, objNone.Value)
        Assert.Equal(0, objNone.IntValue)
        Assert.Equal(IFunctionNotify.ftEvent.ftNothing, objNone.Detach("client"))
    End Sub

    <Fact>
    Public Sub SeparatorArgument_KeepsFlagsUntilDetach()
        Dim objDb As New CTrovisDatabase()
        AddTable(objDb, "_SEPARATOR", {"Name", "Label", "Help"}, {"SEP1", "Settings", "Device settings"})
        Dim objSep As New CSeparator(objDb, "_SEPARATOR", 0)
        Dim objArg As New CSeparatorArgument(objSep)
        Assert.Equal("SEP1", objArg.ID)
        Assert.Equal("Settings", objArg.Name)

        ' Setting the separator's own flags leaves nothing pending.
        objArg.SeparatorFlags = TSeparatorFlags.sf_None
        ' Setting the separator's own flags leaves nothing pending, so Detach reports ftNothing.
        Assert.Equal(IFunctionNotify.ftEvent.ftNothing, objArg.Detach("client"))

        objArg.SeparatorFlags = CType(4, TSeparatorFlags)
        Assert.Equal(CType(4, TSeparatorFlags), objArg.SeparatorFlags)
        ' The new flags are kept only in the argument until Detach; the separator's properties
        ' stay empty.
        Assert.True(objSep.ArgProperties.IsNull)
        ' A value equal to the separator's keeps the pending one.
        objArg.SeparatorFlags = TSeparatorFlags.sf_None
        ' Setting flags equal to the separator's own does not clear the pending value, so Detach
        ' still reports a state change and hands 4 to the separator.
        Assert.Equal(IFunctionNotify.ftEvent.ftArgState, objArg.Detach("client"))
        Assert.Equal(CType(4, TSeparatorFlags), objSep.ArgProperties.SeparatorFlags)

        ' Tokens are looked up under "_SEPARATOR".
        Assert.Equal("Device settings", objArg.GetObjectFromToken("Help"))
        ' A token with no column in "_SEPARATOR" gives Nothing.
        Assert.Null(objArg.GetObjectFromToken("Unit"))
    End Sub

End Class
