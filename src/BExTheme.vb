''' <summary>
''' One formatting theme: its name and styles, kept as they came from the backend or a file.
''' </summary>
Public Class BExTheme
    Private pSer As BExDeSer_Theme

    Friend Sub New(ByVal iSer As BExDeSer_Theme)
        pSer = iSer
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return pSer.THEMENM
        End Get
    End Property

    ''' <summary>
    ''' The whole theme, Readonly flag and styles included, in the form that is written out.
    ''' </summary>
    Public Function Serialize() As BExDeSer_Theme
        Return pSer
    End Function
End Class
