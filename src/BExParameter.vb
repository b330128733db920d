''' <summary>
''' The name and value pairs of one backend call, written in order as one XML string.
''' </summary>
Public Class BExParameter
    Private pParams As New XElement("PARAMETERS")

    Public Sub Add(ByVal iName As String, ByVal iValue As String)
        pParams.Add(New XElement(iName, iValue))
    End Sub

    Public Overrides Function ToString() As String
        Return pParams.ToString(SaveOptions.DisableFormatting)
    End Function
End Class
