' Stand-in for the communication assembly and the backend behind it, which can't be had here.
' A SAPConnection is one backend system; RSR_XLS_RFC answers GET_THEMES, SET_THEMES and NAME_CHECK
' from the themes that the connected system holds.

''' <summary>
''' Tells the handlers that the main connection changed.
''' </summary>
Public Class BExCommunicationEventArgs
    Inherits EventArgs
End Class

''' <summary>
''' One backend system: its server version, whether its user may change themes, and its THEMES document.
''' </summary>
Public Class SAPConnection
    Public ReadOnly Property ServerVersion As String
    Friend ReadOnly MayChangeThemes As Boolean
    Friend Themes As XElement

    Public Sub New(ByVal iServerVersion As String, ByVal iMayChangeThemes As Boolean, Optional ByVal iThemes As String = "<THEMES />")
        ServerVersion = iServerVersion
        MayChangeThemes = iMayChangeThemes
        Themes = XElement.Parse(iThemes)
    End Sub
End Class

Public Class CommunicationFactory
    Private Shared psConnection As SAPConnection
    Private Shared psRFC As New RSR_XLS_RFC

    Public Shared Event MainConnectionChanged(ByVal iArgs As BExCommunicationEventArgs)

    Public Shared ReadOnly Property Connected As Boolean
        Get
            Return psConnection IsNot Nothing
        End Get
    End Property
    Public Shared ReadOnly Property SAPConnection As SAPConnection
        Get
            Return psConnection
        End Get
    End Property
    Public Shared ReadOnly Property RSR_XLS_RFC As RSR_XLS_RFC
        Get
            Return psRFC
        End Get
    End Property

    ''' <summary>
    ''' The host's log on: makes iConnection the main connection.
    ''' </summary>
    Public Shared Sub Connect(ByVal iConnection As SAPConnection)
        psConnection = iConnection
        RaiseEvent MainConnectionChanged(New BExCommunicationEventArgs)
    End Sub
    Public Shared Sub Disconnect()
        Connect(Nothing)
    End Sub
End Class

Public Class RSR_XLS_RFC
    Public Class BICS_PROV_T_MESSAGE
    End Class

    ''' <summary>
    ''' Runs the command in iParameter, the string that BExParameter writes, on the connected system.
    ''' </summary>
    Public Sub RSR_NET_INTERFACE(ByVal iParameter As String, ByRef oReply As String, ByRef oErrorKey() As Byte, ByRef oMessage As BICS_PROV_T_MESSAGE, ByVal iUnused As Object)
        Dim lParam As XElement = XElement.Parse(iParameter)
        Dim lSystem As SAPConnection = CommunicationFactory.SAPConnection
        Select Case lParam.Element("CMD").Value
            Case "GET_THEMES"
                Dim lThemes As New XElement(lSystem.Themes)
                lThemes.SetElementValue("AUTHORIZED", If(lSystem.MayChangeThemes, "X", Nothing))
                oReply = lThemes.ToString
            Case "SET_THEMES"
                lSystem.Themes = XElement.Parse(lParam.Element("THEMES").Value)
            Case "NAME_CHECK"
                Dim lName As String = lParam.Element("OBJNM").Value
                If lName = "" Then
                    oReply = "Enter a name"
                ElseIf lSystem.Themes.Descendants("THEMENM").Any(Function(iThemeName) iThemeName.Value = lName) Then
                    oReply = "Name " & lName & " is already used"
                Else
                    oReply = ""
                End If
        End Select
    End Sub
End Class
