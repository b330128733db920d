' Keeps one shared, in-memory catalogue of named themes that is filled from the backend over the
' RFC interface or from an offline XML file, and written back the same two ways. The shared
' constructor and the connection-change handler decide when a load happens, and psLoaded stops
' repeated loads until the connection changes. Loads and saves go through the BExDeSer_Themes
' structures, using XmlSerializer. The dictionary, the default theme name and the authorization
' flag are shared state: loads set them, Add and Delete change them in memory, and the save
' methods write them out.
Imports System
Imports System.Collections
Imports System.IO
Imports com.sap.bi.et.Communication
Imports System.Xml
Imports System.Xml.Serialization
Public NotInheritable Class BExThemes
    ''' <summary>
    ''' Exception that is raised when an operation is not allowed for a user.
    ''' </summary>
    Public Class NotAuthorized
        Inherits Exception
        Friend Sub New()
            MyBase.New("Not authorized to change themes")
        End Sub
    End Class

    ''' <summary>
    ''' Set only from the AUTHORIZED field of loaded XML and reset on connection change; Delete and
    ''' SaveToBackend check it.
    ''' </summary>
    Private Shared psAuthorized As Boolean
    Private Shared psDefaultTheme As String

    ''' <summary>
    ''' Keyed by theme name, with BExTheme values; Hashtable.Add throws on a duplicate key.
    ''' </summary>
    Private Shared psDic As IDictionary = New Hashtable
    Private Shared psLoaded As Boolean

    Public Shared ReadOnly Property Authorized As Boolean
        Get
            Return psAuthorized
        End Get
    End Property
    Public Shared ReadOnly Property DefaultTheme As String
        Get
            Return psDefaultTheme
        End Get
    End Property

    ''' <summary>
    ''' Changes memory only; the deletion reaches the backend only through a later SaveToBackend.
    ''' </summary>
    Public Shared Sub Delete(ByVal iThemeName As String)
        If Not Authorized Then
            Throw New NotAuthorized
        End If
        If psDic.Contains(iThemeName) Then
            psDic.Remove(iThemeName)
        End If
        ' Deleting the default theme leaves no default rather than a dangling name.
        If iThemeName = psDefaultTheme Then psDefaultTheme = ""
    End Sub

    Public Shared ReadOnly Property Theme(ByVal iName As String) As BExTheme
        Get
            ' Hashtable returns Nothing for a name that is not present.
            Return CType(psDic.Item(iName), BExTheme)
        End Get
    End Property
    Public Shared ReadOnly Property Themes As IEnumerable
        Get
            ' Live key collection; adding or deleting while it is enumerated makes the enumerator
            ' throw.
            Return psDic.Keys
        End Get
    End Property

    Public Shared Function Add(ByVal iName As String) As BExTheme
        Dim lTheme As New BExTheme(New BExDeSer_Theme With {.THEMENM = iName})
        ' Throws ArgumentException if a theme with this name already exists.
        psDic.Add(iName, lTheme)
        Return lTheme
    End Function

    Public Shared Function CheckName(ByVal iName As String) As String
        Dim lParam As BExParameter = New BExParameter
        Dim lABAPErrorKey() As Byte = New Byte(1) {}
        Dim lReturnString As String = ""
        Dim returnMessage As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = New RSR_XLS_RFC.BICS_PROV_T_MESSAGE

        lParam.Add("APPLICATION", "SERVICES")
        lParam.Add("CMD", "NAME_CHECK")
        lParam.Add("OBJNM", iName)
        lParam.Add("TLOGO", "THEM")
        CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParam.ToString, lReturnString, lABAPErrorKey, returnMessage, Nothing)
        Return lReturnString
    End Function


    ''' <summary>
    ''' Runs once, on first use of the class, so a class touched before any connection exists starts
    ''' empty and waits for ConnectionChanged.
    ''' </summary>
    Shared Sub New()
        If CommunicationFactory.Connected AndAlso Not psLoaded Then
            LoadFromBackend()
        End If
        AddHandler CommunicationFactory.MainConnectionChanged, AddressOf ConnectionChanged
    End Sub
    Private Shared Sub ConnectionChanged(ByVal iArgs As BExCommunicationEventArgs)
        ' Everything is cleared first, so themes from the old connection never survive, even when
        ' the new one is not connected.
        psLoaded = False
        psAuthorized = False
        psDefaultTheme = Nothing
        psDic.Clear()
        If CommunicationFactory.Connected AndAlso Not psLoaded Then
            LoadFromBackend()
        End If
    End Sub

    Private Sub New()

    End Sub
    Private Shared Sub CreateFromXml(ByVal iString As String)
        Dim lXmlDoc As New System.Xml.XmlDocument
        lXmlDoc.LoadXml(iString)

        ' The root and the inner theme array are both named THEMES; GetElementsByTagName lists
        ' them in document order, so Item(0) is the outer root. With no THEMES element, the
        ' current state is left unchanged.
        Dim lList As XmlNodeList = lXmlDoc.GetElementsByTagName("THEMES")
        If lList.Count > 0 Then
            Dim sr As New StringReader(lList.Item(0).OuterXml)
            Dim xs As XmlSerializer = New XmlSerializer(GetType(BExDeSer_Themes))
            Dim lSer As BExDeSer_Themes = CType(xs.Deserialize(sr), BExDeSer_Themes)
            psDefaultTheme = lSer.DEFAULTTHEME
            ' Only "X" grants authorization; a missing or empty field gives False.
            psAuthorized = (lSer.AUTHORIZED = "X")
            ' The loaded themes replace those held, including any left by a load that failed partway.
            psDic.Clear()

            If Not lSer.THEMES Is Nothing Then
                For Each lThemeSer As BExDeSer_Theme In lSer.THEMES
                    Dim lTheme As New BExTheme(lThemeSer)
                    psDic.Add(lTheme.Name, lTheme)
                Next
            End If
        End If
    End Sub

    Public Shared Sub LoadFromBackend()
        Dim lParam As BExParameter = New BExParameter
        Dim lABAPErrorKey() As Byte = New Byte(0) {}
        Dim lReturnString As String = ""
        Dim returnMessage As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = New RSR_XLS_RFC.BICS_PROV_T_MESSAGE

        ' The psLoaded guard makes repeat calls do nothing until ConnectionChanged resets it. If
        ' the call or the parse throws, psLoaded stays False and a later call tries again.
        If CommunicationFactory.SAPConnection.ServerVersion >= "4" AndAlso Not psLoaded Then
            lParam.Add("APPLICATION", "THEMES")
            lParam.Add("CMD", "GET_THEMES")
            CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParam.ToString, lReturnString, lABAPErrorKey, returnMessage, Nothing)

            CreateFromXml(lReturnString)

            psLoaded = True
        End If
    End Sub

    Public Shared Sub SaveToBackend()
        Dim lParam As BExParameter = New BExParameter
        Dim lABAPErrorKey() As Byte = New Byte(0) {}
        Dim lWriter As System.IO.StringWriter = New System.IO.StringWriter()
        Dim lResultString As String
        Dim returnMessage As RSR_XLS_RFC.BICS_PROV_T_MESSAGE = New RSR_XLS_RFC.BICS_PROV_T_MESSAGE

        If Not Authorized Then
            Throw New NotAuthorized
        End If

        ' Serialize does not fill AUTHORIZED, so only the default theme and the themes are sent.
        Dim lSer As BExDeSer_Themes = Serialize()
        Dim lXml As XmlSerializer = New XmlSerializer(lSer.GetType())
        lXml.Serialize(lWriter, lSer)
        lResultString = lWriter.GetStringBuilder().ToString

        lParam.Add("APPLICATION", "THEMES")
        lParam.Add("CMD", "SET_THEMES")
        lParam.Add("THEMES", lResultString)
        CommunicationFactory.RSR_XLS_RFC.RSR_NET_INTERFACE(lParam.ToString, lResultString, lABAPErrorKey, returnMessage, Nothing)

    End Sub

    Public Shared Function SaveToFile(ByVal iPath As String) As Boolean
        Try
            Dim lSer As BExDeSer_Themes = Serialize()
            Dim lXml As XmlSerializer = New XmlSerializer(lSer.GetType())
            ' The path is joined without a separator, so iPath must end in one: "C:\temp\" gives
            ' "C:\temp\BExThemesOffline.xml".
            Using lWriter As New StreamWriter(iPath & "BExThemesOffline.xml")
                lXml.Serialize(lWriter, lSer)
                lWriter.Flush()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Shared Function LoadFromFile(ByVal iPath As String) As Boolean
        ' Once themes are loaded from either source, this returns True without reading the file.
        If Not psLoaded Then
            Try
                Using lSr As New StreamReader(iPath & "BExThemesOffline.xml")
                    ' The file carries no AUTHORIZED value, so psAuthorized ends up False after
                    ' this load and Delete and SaveToBackend will throw.
                    CreateFromXml(lSr.ReadToEnd)
                End Using
                psLoaded = True
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
        Return psLoaded
    End Function

    Private Shared Function Serialize() As BExDeSer_Themes
        Dim lSer As New BExDeSer_Themes
        Dim lThemes As New ArrayList
        lSer.DEFAULTTHEME = psDefaultTheme
        ' Themes come out in Hashtable enumeration order, not in the order they were added.
        For Each lTheme As BExTheme In psDic.Values
            lThemes.Add(lTheme.Serialize)
        Next
        ' The typed ToArray gives the BExDeSer_Theme array that XmlSerializer needs; an empty
        ' catalogue gives an empty array, not Nothing.
        lSer.THEMES = CType(lThemes.ToArray(GetType(BExDeSer_Theme)), BExDeSer_Theme())
        Return lSer
    End Function
End Class
