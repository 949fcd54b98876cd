''' <summary>
''' Configuration strings to colours and fonts, icon tables, window themes and message texts
''' </summary>
Public Class CGUIHelpersTests

    ''' <summary>
    ''' ColorFromConfiguration trims the text and then accepts several forms: a known colour name, a
    ''' #RRGGBB hex string, or three or four comma-separated parts written in decimal or 0x-hex.
    ''' With four parts, the first part is the alpha value.
    ''' </summary>
    <Fact>
    Public Sub ColorFromConfiguration_ReadsEachFormat()
        Assert.Equal(Color.Red, CGUIHelpers.ColorFromConfiguration(" Red "))
        ' Color equality also compares the name and the known-colour state, not just the channels.
        ' This check therefore compares only the ARGB values of the parsed hex colour.
        Assert.Equal(Color.FromArgb(255, 128, 0).ToArgb(), CGUIHelpers.ColorFromConfiguration("#FF8000").ToArgb())
        Assert.Equal(Color.FromArgb(255, 128, 0), CGUIHelpers.ColorFromConfiguration("255,128,0"))
        ' With four parts the alpha comes first, so "128,255,0,0" is red at about half opacity.
        Assert.Equal(Color.FromArgb(128, 255, 0, 0), CGUIHelpers.ColorFromConfiguration("128,255,0,0"))
        Assert.Equal(Color.FromArgb(255, 128, 0), CGUIHelpers.ColorFromConfiguration("0xFF,0x80,0x00"))
    End Sub

    ''' <summary>
    ''' A malformed form returns Color.Empty instead of throwing. Callers must therefore test
    ''' IsEmpty rather than catch an exception.
    ''' </summary>
    <Fact>
    Public Sub ColorFromConfiguration_BadFormsGiveEmpty()
        ' a part out of 0..255, a wrong part count, an unknown name
        Assert.True(CGUIHelpers.ColorFromConfiguration("255,256,0").IsEmpty)
        Assert.True(CGUIHelpers.ColorFromConfiguration("0,0,0,-1").IsEmpty)
        Assert.True(CGUIHelpers.ColorFromConfiguration("1,2").IsEmpty)
        Assert.True(CGUIHelpers.ColorFromConfiguration("1,2,3,4,5").IsEmpty)
        Assert.True(CGUIHelpers.ColorFromConfiguration("NoSuchColour").IsEmpty)
    End Sub

    ''' <summary>
    ''' A font is returned only for exactly two parts, family and size, where the size is a positive
    ''' number. A missing size, a non-numeric size, a third part or a size of 0 each give Nothing.
    ''' </summary>
    <Fact>
    Public Sub FontFromConfiguration_FamilyAndSizeElseNothing()
        Dim laFont As Font = CGUIHelpers.FontFromConfiguration("Arial, 9")
        Assert.Equal(9.0F, laFont.SizeInPoints)
        Assert.Null(CGUIHelpers.FontFromConfiguration("Arial"))
        Assert.Null(CGUIHelpers.FontFromConfiguration("Arial, large"))
        Assert.Null(CGUIHelpers.FontFromConfiguration("Arial, 9, Bold"))
        Assert.Null(CGUIHelpers.FontFromConfiguration("Arial, 0"))
    End Sub

    ''' <summary>
    ''' The target is passed by reference and replaced. Afterwards the old table is empty, and the
    ''' variable holds a new table with one entry per source key.
    ''' </summary>
    <Fact>
    Public Sub CopyHashTable_LoadsIconsAndLeavesMissingFilesEmpty()
        Dim lstrIconPath As String = Path.Combine(Path.GetTempPath(), "GuiInterfaceTests.ico")
        ' This writes a real 16x16 icon file, so that the load path succeeds for the "Ok" key.
        Using laBitmap As New Bitmap(16, 16)
            Using laIcon As Icon = Icon.FromHandle(laBitmap.GetHicon())
                Using laFile As FileStream = File.Create(lstrIconPath)
                    laIcon.Save(laFile)
                End Using
            End Using
        End Using
        Dim laSource As New Hashtable()
        laSource("Ok") = lstrIconPath
        laSource("Missing") = Path.Combine(Path.GetTempPath(), "NoSuchIcon.ico")
        Dim laOld As New Hashtable()
        ' The stale key shows that nothing from the earlier target content survives the copy.
        laOld("Stale") = Nothing
        Dim laTarget As Hashtable = laOld

        CGUIHelpers.CopyHashTable(laSource, laTarget)

        Assert.Equal(0, laOld.Count)
        Assert.Equal(2, laTarget.Count)
        Assert.IsType(Of Icon)(laTarget("Ok"))
        ' A file that cannot be loaded keeps its key with a Nothing value, and the copy does not
        ' fail.
        Assert.True(laTarget.ContainsKey("Missing"))
        Assert.Null(laTarget("Missing"))
    End Sub

    ''' <summary>
    ''' With a zero window handle, SetNoWindowTheme returns False and GetWindowThemeByHandle returns
    ''' IntPtr.Zero, without throwing.
    ''' </summary>
    <Fact>
    Public Sub WindowThemes_FailSafelyWithoutTheThemeLibrary()
        Assert.False(CGUIHelpers.SetNoWindowTheme(IntPtr.Zero))
        Assert.Equal(IntPtr.Zero, CGUIHelpers.GetWindowThemeByHandle(IntPtr.Zero))
    End Sub

    ''' <summary>
    ''' The message texts are shared and keyed by enum, and SetLanguageText replaces the text of one
    ''' key only. The Finally block restores the old text so that tests running afterwards see the
    ''' default wording.
    ''' </summary>
    <Fact>
    Public Sub Messages_GiveAndReplaceTexts()
        Dim lstrOld As String = CGUIMessages.Item(CGUIMessages.Keys.WarnKeyNotFound)
        ' Texts are format strings: placeholder {0} takes the table and {1} takes the key.
        Assert.Equal("Error evaluating entry of XML Configuration (DTMCommon): table=T, key=K", _
                     String.Format(CGUIMessages.Item(CGUIMessages.Keys.ErrEvaluateEntry), "T", "K"))
        Try
            CGUIMessages.SetLanguageText(CGUIMessages.Keys.WarnKeyNotFound, "Schluessel fehlt: {0}/{1}")
            Assert.Equal("Schluessel fehlt: T/K", String.Format(CGUIMessages.Item(CGUIMessages.Keys.WarnKeyNotFound), "T", "K"))
            Assert.StartsWith("Error evaluating", CGUIMessages.Item(CGUIMessages.Keys.ErrEvaluateEntry))
        Finally
            CGUIMessages.SetLanguageText(CGUIMessages.Keys.WarnKeyNotFound, lstrOld)
        End Try
    End Sub

End Class
