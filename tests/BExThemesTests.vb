''' <summary>
''' BExThemes and CommunicationFactory hold shared state, so these tests stay in one class, which xunit
''' runs as one collection, one test at a time.
''' </summary>
Public Class BExThemesTests
    ''' <summary>
    ''' Blue is the default and read-only theme and has one style, Header, with BOLD and FRED set;
    ''' Red has only a name, so both a full theme and a bare one are covered.
    ''' </summary>
    Private Const pcThemes As String = "<THEMES><DEFAULTTHEME>Blue</DEFAULTTHEME><THEMES>" &
        "<RSR_SX_THEME><THEMENM>Blue</THEMENM><Readonly>X</Readonly><STYLES><RSR_S_STYLE><STYLENM>3</STYLENM>" &
        "<NAME>Header</NAME><BOLD>X</BOLD><FRED>255</FRED></RSR_S_STYLE></STYLES></RSR_SX_THEME>" &
        "<RSR_SX_THEME><THEMENM>Red</THEMENM></RSR_SX_THEME></THEMES></THEMES>"

    ''' <summary>
    ''' The names are sorted so the assertions don't depend on the order that Themes gives.
    ''' </summary>
    Private Shared Function Names() As String()
        Return BExThemes.Themes.Cast(Of String).OrderBy(Function(iName) iName).ToArray
    End Function

    ''' <summary>
    ''' Each call gives a new, empty temporary folder ending in a separator, so no test sees a file
    ''' left by another.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Return IO.Directory.CreateTempSubdirectory().FullName & IO.Path.DirectorySeparatorChar
    End Function

    <Fact>
    Public Sub LoadsThemesOnConnection()
        ' Each test first connects or disconnects, because BExThemes and CommunicationFactory keep
        ' their state from the test before.
        CommunicationFactory.Connect(New SAPConnection("7", True, pcThemes))
        Assert.Equal({"Blue", "Red"}, Names)
        Assert.Equal("Blue", BExThemes.DefaultTheme)
        Assert.True(BExThemes.Authorized)
        Dim lTheme As BExDeSer_Theme = BExThemes.Theme("Blue").Serialize
        Assert.Equal("X", lTheme.Readonly)
        Assert.Equal("Header", lTheme.Styles(0).NAME)
        ' FRED is text in the XML but compares as the number 255.
        Assert.Equal(255, lTheme.Styles(0).FRED)
    End Sub

    <Fact>
    Public Sub ConnectionChangeLoadsOnlyTheNewSystem()
        CommunicationFactory.Connect(New SAPConnection("7", True, pcThemes))
        ' This document has no DEFAULTTHEME, and its user may not change themes, so nothing from
        ' the first system may be left.
        CommunicationFactory.Connect(New SAPConnection("7", False, "<THEMES><THEMES><RSR_SX_THEME><THEMENM>Green</THEMENM></RSR_SX_THEME></THEMES></THEMES>"))
        Assert.Equal({"Green"}, Names)
        Assert.Null(BExThemes.DefaultTheme)
        Assert.False(BExThemes.Authorized)
    End Sub

    <Fact>
    Public Sub ServerBelowVersion4LoadsNothing()
        ' The document still holds themes, yet a server version of 3 is expected to load none.
        CommunicationFactory.Connect(New SAPConnection("3", True, pcThemes))
        Assert.Empty(Names)
        Assert.False(BExThemes.Authorized)
    End Sub

    <Fact>
    Public Sub AddsANewThemeOnce()
        CommunicationFactory.Connect(New SAPConnection("7", True, pcThemes))
        Assert.Equal("Green", BExThemes.Add("Green").Name)
        Assert.Equal({"Blue", "Green", "Red"}, Names)
        ' A name that is already there is refused with an ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() BExThemes.Add("Blue"))
    End Sub

    <Fact>
    Public Sub DeletingTheDefaultThemeClearsIt()
        CommunicationFactory.Connect(New SAPConnection("7", True, pcThemes))
        BExThemes.Delete("Blue")
        Assert.Equal({"Red"}, Names)
        ' Deleting the default gives an empty string, not Nothing as when the document had no
        ' default.
        Assert.Equal("", BExThemes.DefaultTheme)
    End Sub

    <Fact>
    Public Sub UserWhoMayNotChangeThemesCanNotDeleteOrSave()
        CommunicationFactory.Connect(New SAPConnection("7", False, pcThemes))
        Assert.Throws(Of BExThemes.NotAuthorized)(Sub() BExThemes.Delete("Red"))
        Assert.Throws(Of BExThemes.NotAuthorized)(Sub() BExThemes.SaveToBackend())
        ' Refused calls leave the loaded themes unchanged.
        Assert.Equal({"Blue", "Red"}, Names)
    End Sub

    <Fact>
    Public Sub CheckNameAcceptsOnlyAnUnusedName()
        CommunicationFactory.Connect(New SAPConnection("7", True, pcThemes))
        Assert.Equal("", BExThemes.CheckName("Green"))
        Assert.NotEqual("", BExThemes.CheckName("Blue"))
    End Sub

    <Fact>
    Public Sub SavedThemesComeBackOnTheNextConnection()
        Dim lSystem As New SAPConnection("7", True, pcThemes)
        CommunicationFactory.Connect(lSystem)
        BExThemes.Add("Green")
        BExThemes.Delete("Red")
        BExThemes.SaveToBackend()
        ' The same SAPConnection is reconnected, so SET_THEMES has already replaced its Themes,
        ' and this reload reads the saved state back.
        CommunicationFactory.Connect(lSystem)
        Assert.Equal({"Blue", "Green"}, Names)
        Assert.Equal("Blue", BExThemes.DefaultTheme)
        Assert.Equal("Header", BExThemes.Theme("Blue").Serialize.Styles(0).NAME)
    End Sub

    <Fact>
    Public Sub SavedFileLoadsOfflineWithEditingRefused()
        Dim lFolder As String = NewFolder()
        CommunicationFactory.Connect(New SAPConnection("7", True, pcThemes))
        Assert.True(BExThemes.SaveToFile(lFolder))
        ' After disconnecting, the file is the only source, and offline loading refuses editing
        ' even though the user who saved it was authorized.
        CommunicationFactory.Disconnect()
        Assert.True(BExThemes.LoadFromFile(lFolder))
        Assert.Equal({"Blue", "Red"}, Names)
        Assert.Equal("Blue", BExThemes.DefaultTheme)
        Assert.Equal("Header", BExThemes.Theme("Blue").Serialize.Styles(0).NAME)
        Assert.False(BExThemes.Authorized)
    End Sub

    <Fact>
    Public Sub LoadFromFileNeedsTheFileOnlyWhenNothingIsLoaded()
        CommunicationFactory.Disconnect()
        Assert.False(BExThemes.LoadFromFile(NewFolder))
        CommunicationFactory.Connect(New SAPConnection("7", True, pcThemes))
        ' While connected, themes are already loaded, so an empty folder still gives True.
        Assert.True(BExThemes.LoadFromFile(NewFolder))
        Assert.Equal({"Blue", "Red"}, Names)
    End Sub
End Class
