' Loads an assembly by name, finds a public method in it from a dotted "Namespace.Class.Method"
' string, and invokes that method. The name is split from the right, and the namespace and class
' parts only need to match the trailing segments of a type's namespace and name. Candidates are
' filtered by name and parameter count, optionally by return TypeCode, and then by whether each
' non-Nothing argument fits its parameter type. Failures are written to the event log instead of
' being thrown, so callers see Nothing or False. The usual order is LoadAssembly, then
' GetInvokeMethode, then InvokeFunction with the same arguments.
Option Explicit On
Option Strict On
Imports System.Runtime.Remoting
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Serialization.Formatters
Imports LANTAVIA.Libraries.EventLog

Public Class CRemoteLoader
    Private m_EventLog As LANTAVIA.Libraries.EventLog.IEventLog = Nothing

    ''' <summary>
    ''' Being private, this constructor leaves outside callers with only the one that takes an event
    ''' log.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Sub New(ByVal aEventLog As LANTAVIA.Libraries.EventLog.IEventLog)
        m_EventLog = aEventLog
    End Sub

    ''' <summary>
    ''' True when the dot-separated segments of astrLookUp equal the trailing segments of
    ''' astrName. For example, "A.B.C" matches "B.C" and "C" but not "X.C", and it never matches
    ''' "Z.A.B.C" because astrLookUp has more segments. Nothing for astrName counts as "".
    ''' </summary>
    Private Function ExamineString(ByVal astrName As String, ByVal astrLookUp As String) As Boolean
        Dim delimiter As String = "."
        Dim charSeparators() As Char = delimiter.ToCharArray()
        Dim StringArray() As String = Nothing
        Dim LookUpStringArray() As String = Nothing
        Dim i As Integer, x As Integer
        Dim MatchPart As Boolean = False
        If astrName = Nothing Then
            astrName = ""
        End If
        Try
            StringArray = astrName.Split(charSeparators)
            LookUpStringArray = astrLookUp.Split(charSeparators)
            If LookUpStringArray.Length <= StringArray.Length Then
                x = StringArray.Length - 1
                For i = LookUpStringArray.Length - 1 To 0 Step -1
                    If LookUpStringArray(i).CompareTo(StringArray(x)) <> 0 Then
                        Return False
                    End If
                    x -= 1
                Next
                MatchPart = True
            End If
        Catch exc As Exception
            LANTAVIA.Libraries.EventLog.CTraceLog.TraceErrorExceptionCC(m_EventLog, exc)
            Return False
        End Try
        Return MatchPart
    End Function

    ''' <summary>
    ''' Fills the outputs from the right: "A.B.C.D" gives function "D", class "C" and namespace
    ''' "A.B". With fewer segments, the outputs that are not reached keep the values passed in,
    ''' which the callers set to "".
    ''' </summary>
    Private Sub SplitString(ByVal astrFunctionName As String, ByRef aFuncName As String, ByRef aClass As String, ByRef aNameSpace As String)
        Dim delimiter As String = "."
        Dim charSeparators() As Char = delimiter.ToCharArray()
        Dim StringArray() As String = Nothing
        Dim i As Integer
        Dim nindex As Integer
        Try
            StringArray = astrFunctionName.Split(charSeparators)
            nindex = 1
            For i = StringArray.Length To 1 Step -1
                Select Case nindex
                    Case 1
                        aFuncName = StringArray(i - 1)
                    Case 2
                        aClass = StringArray(i - 1)
                    Case 3
                        aNameSpace = StringArray(i - 1)
                    ' Segments left of the third from the end are prepended to build a namespace
                    ' with several parts.
                    Case Else
                        aNameSpace = StringArray(i - 1) + delimiter + aNameSpace
                End Select
                nindex += 1
            Next
        Catch exc As Exception
            LANTAVIA.Libraries.EventLog.CTraceLog.TraceErrorExceptionCC(m_EventLog, exc)
        End Try
    End Sub

    Private Function CheckTypes(ByVal aDataType As TypeCode, ByVal aDataTypes() As TypeCode) As Boolean
        Try
            ' A Nothing or empty list accepts any return type, so callers can skip return-type
            ' filtering.
            If IsNothing(aDataTypes) OrElse aDataTypes.Length = 0 Then Return True
            Return Array.IndexOf(aDataTypes, aDataType) <> -1
        Catch exc As Exception
            LANTAVIA.Libraries.EventLog.CTraceLog.TraceErrorExceptionCC(m_EventLog, exc)
        End Try
        Return False
    End Function

    Public Function LoadAssembly(ByVal astrFilename As String) As System.Reflection.Assembly
        Dim objAssembly As System.Reflection.Assembly = Nothing
        Try
            ' Assembly.Load takes an assembly name rather than a file path; any failure is logged
            ' and gives Nothing.
            objAssembly = System.Reflection.Assembly.Load(astrFilename)
        Catch exc As Exception
            LANTAVIA.Libraries.EventLog.CTraceLog.TraceErrorExceptionCC(m_EventLog, exc)
        End Try
        Return objAssembly
    End Function

    Public Function GetMethodeReturnType(ByVal aobjAssembly As System.Reflection.Assembly, ByVal astrFunctionName As String, ByRef aType As TypeCode) As Boolean
        Dim strFuncName As String = ""
        Dim strClass As String = ""
        Dim strNamespace As String = ""
        SplitString(astrFunctionName, strFuncName, strClass, strNamespace)
        Try
            For Each objType As Type In aobjAssembly.GetTypes()

                Dim objMis() As MethodInfo = objType.GetMethods(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public)
                For Each objMi As MethodInfo In objMis
                    ' ReflectedType is the same for every method of objType, so a namespace or
                    ' class mismatch on the first method leaves the whole type with Exit For.
                    If strNamespace <> "" And Not ExamineString(objMi.ReflectedType.Namespace, strNamespace) Then Exit For
                    If strClass <> "" And Not ExamineString(objMi.ReflectedType.Name, strClass) Then Exit For

                    If objMi.Name.CompareTo(strFuncName) = 0 Then
                        ' A Void return is reported as TypeCode.Empty; other non-primitive types
                        ' come back from GetTypeCode as Object.
                        If objMi.ReturnType.Name.CompareTo("Void") = 0 Then
                            aType = TypeCode.Empty
                        Else
                            aType = Type.GetTypeCode(objMi.ReturnType)
                        End If
                        ' The first method with the right name wins, whatever its overloads or
                        ' parameters.
                        Return True
                    End If

                Next

            Next

        Catch exc As Exception
            LANTAVIA.Libraries.EventLog.CTraceLog.TraceErrorExceptionCC(m_EventLog, exc)
        End Try
        Return False
    End Function

    Public Function GetInvokeMethode(ByVal aobjAssembly As System.Reflection.Assembly, ByVal astrFunctionName As String, ByVal aobjParameters() As Object, ByVal aDataTypes() As TypeCode) As System.Reflection.MethodInfo
        Dim bFound As Boolean = False
        Dim strFuncName As String = ""
        Dim strClass As String = ""
        Dim strNamespace As String = ""
        Dim nPmtCount As Integer = 0
        If Not IsNothing(aobjParameters) Then
            nPmtCount = aobjParameters.Length
        End If
        SplitString(astrFunctionName, strFuncName, strClass, strNamespace)
        Try
            For Each objType As Type In aobjAssembly.GetTypes()

                Dim objList As System.Collections.ArrayList = New System.Collections.ArrayList()
                Dim objMis() As MethodInfo = objType.GetMethods(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public)
                For Each objMi As MethodInfo In objMis
                    If strNamespace <> "" And Not ExamineString(objMi.ReflectedType.Namespace, strNamespace) Then Exit For
                    If strClass <> "" And Not ExamineString(objMi.ReflectedType.Name, strClass) Then Exit For
                    ' Only methods whose parameter count equals the number of supplied arguments
                    ' become candidates; Nothing for aobjParameters counts as zero.
                    If objMi.Name.CompareTo(strFuncName) = 0 And objMi.GetParameters().Length = nPmtCount Then
                        Dim dataType As TypeCode
                        If objMi.ReturnType.Name.CompareTo("Void") = 0 Then
                            dataType = TypeCode.Empty
                        Else
                            dataType = Type.GetTypeCode(objMi.ReturnType)
                        End If
                        If CheckTypes(dataType, aDataTypes) Then
                            objList.Add(objMi)
                            ' bFound records a name, count and return-type match only, so when
                            ' candidates exist but all fail the argument check, the per-parameter
                            ' traces are logged instead of "not found".
                            bFound = True
                        End If
                    End If
                Next
                For Each objMi As MethodInfo In objList
                    Dim y As Integer = 0
                    Dim bError As Boolean = False
                    ' A parameterless candidate needs no argument check and is returned at once.
                    If objMi.GetParameters().Length = 0 Then
                        Return objMi
                    End If
                    For Each objParameterInfo As ParameterInfo In objMi.GetParameters()
                        ' A Nothing argument passes for any parameter. A boxed Integer 5 fits an
                        ' Integer or Object parameter, but it is rejected for a Double parameter
                        ' because Double is not assignable from Int32.
                        If Not IsNothing(aobjParameters(y)) AndAlso Not objParameterInfo.ParameterType.IsAssignableFrom(aobjParameters(y).GetType) Then
                            LANTAVIA.Libraries.EventLog.CTraceLog.TraceErrorCC(m_EventLog, "incompatible type in function {1} with parameter {0}", y, astrFunctionName)
                            bError = True
                        End If
                        y += 1
                    Next
                    ' The first candidate whose arguments all fit is returned, and the search
                    ' stops at the first type that has one.
                    If Not bError Then
                        Return objMi
                    End If
                Next
            Next

        Catch exc As Exception
            LANTAVIA.Libraries.EventLog.CTraceLog.TraceErrorExceptionCC(m_EventLog, exc)
        End Try
        If Not bFound Then
            LANTAVIA.Libraries.EventLog.CTraceLog.TraceErrorCC(m_EventLog, "function {0} not found or wrong number of parameters", astrFunctionName)
        End If
        Return Nothing
    End Function

    Public Function InvokeFunction(ByVal aMethod2invoke As System.Reflection.MethodInfo, ByVal aobjParameters() As Object, ByRef aobjRes As Object) As Boolean
        Try
            ' An instance method runs on a new object of its class.
            Dim objTarget As Object = Nothing
            If Not aMethod2invoke.IsStatic Then objTarget = Activator.CreateInstance(aMethod2invoke.ReflectedType)
            ' Arguments that are Nothing are handed on as Nothing, even when all of them are.
            aobjRes = aMethod2invoke.Invoke(objTarget, aobjParameters)
            Return True
        Catch err As Exception
            ' Invoke wraps exceptions thrown by the target in an outer exception, so the inner one
            ' is logged when present. Exit Function then returns False and leaves aobjRes
            ' unchanged.
            LANTAVIA.Libraries.EventLog.CTraceLog.TraceErrorExceptionCC(m_EventLog, If(err.InnerException, err))
            Exit Function
        End Try
    End Function

End Class
