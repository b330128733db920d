''' <summary>
''' Plain field-only structures that XmlSerializer maps to and from the theme XML, with public field
''' names used as element names. BExDeSer_Themes is the document root and holds the default theme
''' name, the authorization flag and the theme array; each BExDeSer_Theme holds its name and an
''' array of BExDeSer_Style records.
''' </summary>
Public Structure BExDeSer_Style
    Public STYLENM As Int32
    Public NAME As String
    Public FONTSIZE As Int32
    Public BOLD, ITALIC, UNDERLINE, SUBSCRIPT, SUPERSCRIPT As String
    Public FALPHA, FRED, FGREEN, FBLUE As Int32
    Public HALIGNMENT, VALIGNMENT As Int32
    Public ALPHA, RED, GREEN, BLUE As Int32
    Public INDENT As Int32
    Public FCINDEX, CINDEX As Int32
    Public WRAPTEXT As String
    Public FLTYPE As String
    Public FLRED, FLGREEN, FLBLUE, FLCINDEX As Int32
    Public FLWEIGHT As String
    Public FRTYPE As String
    Public FRRED, FRGREEN, FRBLUE, FRCINDEX As Int32
    Public FRWEIGHT As String
    Public FTTYPE As String
    Public FTRED, FTGREEN, FTBLUE, FTCINDEX As Int32
    Public FTWEIGHT As String
    Public FBTYPE As String
    Public FBRED, FBGREEN, FBBLUE, FBCINDEX As Int32
    Public FBWEIGHT As String
End Structure
Public Structure BExDeSer_Theme
    Public THEMENM As String
    ''' <summary>
    ''' Brackets are needed because Readonly is a Visual Basic keyword.
    ''' </summary>
    Public [Readonly] As String
    ''' <summary>
    ''' Each style is written as an RSR_S_STYLE element inside a STYLES wrapper.
    ''' </summary>
    <Xml.Serialization.XmlArray("STYLES")> <Xml.Serialization.XmlArrayItem("RSR_S_STYLE")> Public Styles() As BExDeSer_Style
End Structure

<Xml.Serialization.XmlRoot("THEMES")> _
Public Structure BExDeSer_Themes
    Public DEFAULTTHEME As String
    ''' <summary>
    ''' This array element shares the name THEMES with the root, which is why the reader takes the
    ''' first match.
    ''' </summary>
    <Xml.Serialization.XmlArray("THEMES")> <Xml.Serialization.XmlArrayItem("RSR_SX_THEME")> Public THEMES() As BExDeSer_Theme
    ''' <summary>
    ''' Loading reads "X" as authorized; Serialize leaves it unset.
    ''' </summary>
    Public AUTHORIZED As String
End Structure
