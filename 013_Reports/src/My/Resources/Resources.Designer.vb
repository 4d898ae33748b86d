' The glyphs ReportBrowser names (the designer file and its images were not in the tree): blank
' placeholder images, embedded as Reports.My.Resources.<name>.png.
Imports System.IO

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Friend ReadOnly Property View_Document_1_16_n_p() As Bitmap
            Get
                Return Glyph("View_Document_1_16_n_p")
            End Get
        End Property

        Friend ReadOnly Property Report_Histogram_16_n_p() As Bitmap
            Get
                Return Glyph("Report_Histogram_16_n_p")
            End Get
        End Property

        Friend ReadOnly Property Compile_16_n_p() As Bitmap
            Get
                Return Glyph("Compile_16_n_p")
            End Get
        End Property

        Private Function Glyph(ByVal name As String) As Bitmap
            Using s As Stream = GetType(Resources).Assembly.GetManifestResourceStream("Reports.My.Resources." & name & ".png")
                Using image As New Bitmap(s)
                    Return New Bitmap(image)
                End Using
            End Using
        End Function

    End Module

End Namespace
