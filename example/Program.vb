''' <summary>
''' The host's part: logs on to a stand-in system and works with its themes.
''' </summary>
Module Program
    ''' <summary>
    ''' The True flag lets this user change themes, which the Add and SaveToBackend calls below
    ''' need; the document's one theme, Classic, is also its default.
    ''' </summary>
    Sub Main()
        CommunicationFactory.Connect(New SAPConnection("7", True,
            "<THEMES><DEFAULTTHEME>Classic</DEFAULTTHEME><THEMES><RSR_SX_THEME><THEMENM>Classic</THEMENM></RSR_SX_THEME></THEMES></THEMES>"))
        For Each lName As String In BExThemes.Themes
            Console.WriteLine("Theme: " & lName)
        Next
        Console.WriteLine("Check of ""Classic"": " & BExThemes.CheckName("Classic"))
        ' CheckName gives an empty string for an unused name and a message otherwise, so Modern
        ' prints empty and Classic prints the used-name text.
        Console.WriteLine("Check of ""Modern"": " & BExThemes.CheckName("Modern"))
        BExThemes.Add("Modern")
        BExThemes.SaveToBackend()
        Dim lFolder As String = IO.Path.GetTempPath()
        ' GetTempPath ends in a separator, so the printed path joins cleanly.
        Console.WriteLine("Saved to " & lFolder & "BExThemesOffline.xml: " & BExThemes.SaveToFile(lFolder))
        CommunicationFactory.Disconnect()
    End Sub
End Module
