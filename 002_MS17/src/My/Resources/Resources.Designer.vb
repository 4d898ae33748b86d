' The glyphs ClaimsEditor names (the designer file and its images were not in the tree): blank
' placeholder images, embedded as MS17.My.Resources.<name>.png.
Imports System.IO

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Friend ReadOnly Property Database_16_n_p() As Bitmap
            Get
                Return Glyph("Database_16_n_p")
            End Get
        End Property

        Friend ReadOnly Property Exit_Door_1_16_n_p() As Bitmap
            Get
                Return Glyph("Exit_Door_1_16_n_p")
            End Get
        End Property

        Friend ReadOnly Property Green_Checkmark_16_n_p8() As Bitmap
            Get
                Return Glyph("Green_Checkmark_16_n_p8")
            End Get
        End Property

        Friend ReadOnly Property Printer_16_n_p8() As Bitmap
            Get
                Return Glyph("Printer_16_n_p8")
            End Get
        End Property

        Friend ReadOnly Property Red_Delete_16_n_p8() As Bitmap
            Get
                Return Glyph("Red_Delete_16_n_p8")
            End Get
        End Property

        Friend ReadOnly Property Task_Done_16_n_p() As Bitmap
            Get
                Return Glyph("Task_Done_16_n_p")
            End Get
        End Property

        Friend ReadOnly Property Task_List_16_n_p() As Bitmap
            Get
                Return Glyph("Task_List_16_n_p")
            End Get
        End Property

        Friend ReadOnly Property Text_Document_16_n_p() As Bitmap
            Get
                Return Glyph("Text_Document_16_n_p")
            End Get
        End Property

        Friend ReadOnly Property Tile_Horizontally_16_n_p() As Bitmap
            Get
                Return Glyph("Tile_Horizontally_16_n_p")
            End Get
        End Property

        Friend ReadOnly Property Upload_to_Web_16_n_p8() As Bitmap
            Get
                Return Glyph("Upload_to_Web_16_n_p8")
            End Get
        End Property

        Friend ReadOnly Property View_Database_16_n_p8() As Bitmap
            Get
                Return Glyph("View_Database_16_n_p8")
            End Get
        End Property

        Friend ReadOnly Property fragment1() As Bitmap
            Get
                Return Glyph("fragment1")
            End Get
        End Property

        Friend ReadOnly Property fragment2() As Bitmap
            Get
                Return Glyph("fragment2")
            End Get
        End Property

        Friend ReadOnly Property fragmentblank() As Bitmap
            Get
                Return Glyph("fragmentblank")
            End Get
        End Property

        Friend ReadOnly Property taskdone1() As Bitmap
            Get
                Return Glyph("taskdone1")
            End Get
        End Property

        Friend ReadOnly Property taskdone2() As Bitmap
            Get
                Return Glyph("taskdone2")
            End Get
        End Property

        Friend ReadOnly Property tlist1() As Bitmap
            Get
                Return Glyph("tlist1")
            End Get
        End Property

        Friend ReadOnly Property tlist2() As Bitmap
            Get
                Return Glyph("tlist2")
            End Get
        End Property

        Private Function Glyph(ByVal name As String) As Bitmap
            Using s As Stream = GetType(Resources).Assembly.GetManifestResourceStream("MS17.My.Resources." & name & ".png")
                Using image As New Bitmap(s)
                    Return New Bitmap(image)
                End Using
            End Using
        End Function

    End Module

End Namespace
