Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Environment
Imports System.Drawing
Imports System.IO

''' <summary>
''' general definitions and methods for GUIs
''' </summary>
Public Class CGUIHelpers

    'general constants
    Private Const WM_USER As Integer = &H400
    ''' <summary>
    ''' Status bars and progress bars both answer the shared common-control background message,
    ''' so SB_SETBKCOLOR and PBM_SETBKCOLOR are both &amp;H2001.
    ''' </summary>
    Private Const CCM_FIRST As Integer = &H2000
    Private Const CCM_SETBKCOLOR As Integer = (CCM_FIRST + 1)
    'same constants for APIs
    Public Const SB_GETRECT As Integer = WM_USER + 10
    ''' <summary>
    ''' &amp;H407; the callee writes into an integer array passed through the array overload of
    ''' SendMessage.
    ''' </summary>
    Public Const SB_GETBORDERS As Integer = WM_USER + 7
    Public Const SB_SETBKCOLOR As Integer = CCM_SETBKCOLOR
    ''' <summary>
    ''' &amp;H40F.
    ''' </summary>
    Private Const SB_SETICON As Integer = WM_USER + 15 '   (wParam = part index, lParam = hIcon)
    ''' <summary>
    ''' &amp;H401; SB_SETTEXT is defined as this value.
    ''' </summary>
    Private Const SB_SETTEXTA As Integer = WM_USER + 1
    Private Const SB_SETTEXT As Integer = SB_SETTEXTA
    'same constants for APIs
    Public Const PBM_SETBARCOLOR As Integer = WM_USER + 9 'wParam not used, must be zero. lParam = suitable color value or -1 for the default color.
    Public Const PBM_SETBKCOLOR As Integer = CCM_SETBKCOLOR 'wParam not used, must be zero. lParam = suitable color value or -1 for the default color.

    ''' <summary>
    ''' define the missing API to get status bar rectangle from its control id
    ''' </summary>
    ''' <remarks>24.09.07</remarks>
    Public Structure RECT
        ''' <summary>
        ''' The field order must stay left, top, right, bottom. The structure is marshalled by
        ''' reference into the Win32 RECT layout, so reordering would mix up the coordinates.
        ''' </summary>
        Dim left, top, right, bottom As Integer
    End Structure
    ''' <summary>
    ''' Overload for messages that fill a rectangle, such as SB_GETRECT. The native side writes
    ''' into lParam, so it must be ByRef.
    ''' </summary>
    <DllImport("USER32.DLL")> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, _
                                        ByVal Msg As Integer, _
                                        ByVal wParam As Integer, _
                                        ByRef lParam As RECT) As Integer
    End Function

    ''' <summary>
    ''' The array is passed to the native side as a pointer to its first element. It must hold
    ''' at least as many integers as the message writes.
    ''' </summary>
    <DllImport("USER32.DLL")> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, _
                                      ByVal Msg As Integer, _
                                      ByVal wParam As Integer, _
                                      ByVal lParam() As Integer) As Integer
    End Function

    ''' <summary>
    ''' Overload for plain integer arguments, such as color values for the background and bar
    ''' color messages.
    ''' </summary>
    <DllImport("USER32.DLL")> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, _
                                      ByVal Msg As Integer, _
                                      ByVal wParam As Integer, _
                                      ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' define the missing API to set background of status bar control id
    ''' </summary>
    ''' <param name="HWnd">control id</param>
    ''' <returns>return value not 0 if API has failed</returns>
    ''' <remarks>14.08.08</remarks>
    <DllImport("uxtheme.dll")> Private Shared Function SetWindowTheme(ByVal HWnd As IntPtr, ByVal SubAppName As String, ByVal SubIdList As String) As Integer
    End Function

    ''' <summary>
    ''' define the missing API to get status bar background of status bar control id
    ''' </summary>
    ''' <param name="HWnd">control id</param>
    ''' <returns>theme id, IntPtr.Zero if API has failed</returns>
    ''' <remarks>14.08.08</remarks>
    <DllImport("uxtheme.dll")> Private Shared Function GetWindowTheme(ByVal HWnd As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' conversion from configuration string to System.Drawing.Color
    ''' format either name or html string "#RRGGBB"
    ''' </summary>
    ''' <param name="aColorCfgString">config value for a color</param>
    ''' <returns>Color structure from System.Drawing</returns>
    ''' <revision>
    '''   19.04.2012
    '''   Align .Net 3.5/4.0
    ''' </revision>
    ''' <revision>
    '''   16.06.2011
    '''   Add direct usage of config values for color definition in hex format ("0xRRGGBB)
    ''' </revision>
    Public Shared Function ColorFromConfiguration(ByVal aColorCfgString As String) As Color
        ' "0x" is rewritten to the VB hex prefix so that IsNumeric and CType accept hex parts.
        ' For example, "0xFF,0x80,0x00" becomes "&HFF,&H80,&H00", which gives 255, 128, 0. The
        ' replacement is case sensitive, so "0X" is left unchanged.
        Dim lstrCfgString As String = aColorCfgString.Trim().Replace("0x", "&H")
        ' Part count decides the format: 1 is a color name or HTML string, 3 is R,G,B, 4 is
        ' A,R,G,B, and any other count gives Color.Empty.
        Dim lastrColorCfgVals() As String = lstrCfgString.Split(","c)
        Dim laColorFromBrowser As Color

        If lastrColorCfgVals.Length = 1 Then
            ' FromName does not throw. An unknown name yields a color whose IsKnownColor is
            ' False, so the code falls through to the HTML attempt.
            Dim laColorValue As Color = Color.FromName(lastrColorCfgVals(0))
            If laColorValue.IsKnownColor = True Then
                Return laColorValue
            End If
            ' FromHtml throws on malformed text. The exception is swallowed and Color.Empty
            ' returned, so callers must test IsEmpty. For example, "#FF8000" gives 255, 128,
            ' 0.
            Try
                laColorFromBrowser = ColorTranslator.FromHtml(lastrColorCfgVals(0))
                If Not (laColorFromBrowser.IsEmpty) Then
                    Return (laColorFromBrowser)
                End If
            Catch ex As Exception

            End Try
            Return (Color.Empty)
        ElseIf (lastrColorCfgVals.Length < 3) _
        OrElse (lastrColorCfgVals.Length > 4) Then
                Return (Color.Empty)
        End If
        ' One slot per comma part. Slots stay 0 unless the matching part is numeric.
        Dim larrColorVals(lastrColorCfgVals.Length - 1) As Integer
        Dim lngCI As Integer
        For lngCI = 0 To lastrColorCfgVals.Length - 1
            ' Non-numeric parts are skipped and leave 0 in their slot, so "255,abc,0" gives
            ' 255, 0, 0 rather than Color.Empty.
            If IsNumeric(lastrColorCfgVals(lngCI)) Then
                larrColorVals(lngCI) = CType(lastrColorCfgVals(lngCI), Integer)
                ' Every numeric part must lie in 0..255. A single part outside that range
                ' makes the whole result Color.Empty.
                If (larrColorVals(lngCI) < 0) Or (larrColorVals(lngCI) > Byte.MaxValue) Then
                    Return (Color.Empty)
                End If
            End If
        Next
        If lastrColorCfgVals.Length = 3 Then
            Return (Color.FromArgb(larrColorVals(0), larrColorVals(1), larrColorVals(2)))
        ElseIf lastrColorCfgVals.Length = 4 Then
            ' With four parts the first is alpha. For example, "128,255,0,0" gives a
            ' half-transparent red.
            Return (Color.FromArgb(larrColorVals(0), larrColorVals(1), larrColorVals(2), larrColorVals(3)))
        End If
        Return (Color.Empty)
    End Function


    ''' <summary>
    ''' conversion from configuration string to System.Drawing.Font
    ''' format Family, Size in points
    ''' </summary>
    ''' <param name="aFontCfgString">config value for a font</param>
    ''' <returns>Font structure from System.Drawing</returns>
    ''' <remarks>19.04.2012</remarks>
    Public Shared Function FontFromConfiguration(ByVal aFontCfgString As String) As Font
        ' Expected format is "Family,Size" with the size in points. For example, "Arial, 9"
        ' gives Arial at 9 points, and IsNumeric accepts the leading space in " 9".
        Dim lstrCfgString As String = aFontCfgString.Trim()
        Dim lastrFontCfgVals() As String = lstrCfgString.Split(","c)

        ' Any count other than exactly two parts, or a non-numeric size, returns Nothing
        ' without trying to build a font.
        If (lastrFontCfgVals.Length = 2) _
        AndAlso (IsNumeric(lastrFontCfgVals(1))) Then
            Try
                Return (New Font(lastrFontCfgVals(0), _
                                 CSng(lastrFontCfgVals(1))))
            Catch ex As Exception
                ' Font construction errors, such as a size of zero or less, return Nothing
                ' instead of propagating. Callers must check for Nothing.
                Return (Nothing)
            End Try
        Else
            Return (Nothing)
        End If

    End Function
    ''' <summary>
    ''' copy HashTable with icons representing parameter states
    ''' </summary>
    ''' <param name="aSourceImageList">source icons</param>
    ''' <param name="aTargetImageList">target icons to be cleared and refreshed 
    ''' before calling this routine from Eclipse to avoid garbage collections</param>
    ''' <remarks>
    '''   29.05.2014
    '''   The resulting icons shall be disposed explicitly now when no longer used!
    ''' </remarks>
    Public Shared Sub CopyHashTable(ByVal aSourceImageList As Hashtable, ByRef aTargetImageList As Hashtable)
        ' Every source value must be a String path, otherwise DirectCast throws. Keys are read
        ' as strings too.
        Dim lstrKey As String
        Dim lstrValue As String
        'reset oInmageList if it was already used before 
        If Not (aTargetImageList Is Nothing) Then
            'The disposal of the icon objects is too dangerous. There are several tree views and maybe other 
            'controls that use the same icon objects. So every disposal of unused controls 
            'must destroy these icon objects which are (dynamically) loaded from disk directly.
            'But if there are some icon objects that are referenced on other places they become 'disposed'
            'but are still used - without assigning new values - these places work with the old (disposed) icon object.
            'If this disposal is a little too early (because the icon object is disposed, but used after this, 
            'the consequence is a crash of the application.
            'One work around would be the disposal of icon values at the very end of the application.
            'But the garbage collector handles this probably good enough. 
            aTargetImageList.Clear()
        End If
        'create HashTable aur icons
        aTargetImageList = New Hashtable()
        ' Keys come from a Hashtable, so Add never meets a duplicate. A missing file stores
        ' Nothing under its key instead of failing.
        For Each lstrKey In aSourceImageList.Keys
            lstrValue = DirectCast(aSourceImageList.Item(lstrKey), String)
            aTargetImageList.Add(lstrKey, CGUIHelpers.GetIconByPath(lstrValue))
        Next 'maybe other error reaction
    End Sub

    Public Shared Function GetIconByPath(ByVal aPath As String) As Icon
        ' File.Exists returns False for Nothing, empty or inaccessible paths, so those give
        ' Nothing. New Icon can still throw for an existing file that is not a valid icon.
        If (File.Exists(aPath) = False) Then
            Return (Nothing)
        Else
            Return (New Icon(aPath))
        End If
    End Function


    'definition of windows version - SP 1 <-> XP/2003 etc.
    ''' <summary>
    ''' definition of windows version - SP 1 <-> XP/2003 etc.
    ''' </summary>
    ''' <returns>true if windows.winxp/winsbs2003 or greater, false otherwise</returns>
    ''' <remarks>30.04.2008</remarks>
    Public Shared Function IsWinXpOrGreater() As Boolean
        ' Versions 6.x and later are always accepted. A 5.x version needs a minor of at least
        ' 1, and anything below 5 is rejected. For example, 5.0 gives False, 5.1 gives True
        ' and 5.2 gives True.
        If (Environment.OSVersion.Version.Major < 6) Then
            If (Environment.OSVersion.Version.Major < 5) Or (Environment.OSVersion.Version.Minor < 1) Then
                Return (False)
            End If
        End If
        Return (True)
    End Function

    ''' <summary>
    ''' aHWnd: windows-hwnd
    ''' Set No theme for a control
    ''' </summary>
    ''' <param name="aHWnd">control id</param>
    ''' <returns>true if API was executed successfully</returns>
    ''' <remarks>14.08.08</remarks>
    Public Shared Function SetNoWindowTheme(ByVal aHWnd As IntPtr) As Boolean
        Try
            ' Empty strings rather than Nothing for both names switch visual styles off for
            ' this window. The API returns an HRESULT where 0 means success. The Catch turns a
            ' missing uxtheme.dll or entry point into False.
            Return (SetWindowTheme(aHWnd, "", "") = 0)
        Catch ex As Exception
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' aHWnd: windows-hwnd
    ''' Get theme of a control
    ''' </summary>
    ''' <param name="aHWnd">control id</param>
    ''' <returns>theme id, IntPtr.zero if API fired exception</returns>
    ''' <remarks>14.08.08</remarks>
    Public Shared Function GetWindowThemeByHandle(ByVal aHWnd As IntPtr) As IntPtr
        Try
            ' IntPtr.Zero is returned both when the window has no theme and when the call
            ' throws, so the two cases cannot be told apart.
            Return (GetWindowTheme(aHWnd))
        Catch ex As Exception
            Return (IntPtr.Zero)
        End Try
    End Function

    ''' <summary>
    ''' All members are Shared. The public constructor only allows creating an instance.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
