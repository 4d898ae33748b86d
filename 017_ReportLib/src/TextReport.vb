Imports DevExpress.XtraReports.UI

''' <summary>A text report printed line by line: bind BindingSource1 to TextLines and show the preview.</summary>
Public Class TextReport
    Inherits XtraReport

    Public ReadOnly tbText As New XRLabel
    Public ReadOnly BindingSource1 As New BindingSource

    Public Sub New()
        Dim detail As New DetailBand
        tbText.Width = 750
        tbText.Font = New Font("Courier New", 9, FontStyle.Regular, GraphicsUnit.Point)
        tbText.DataBindings.Add(New XRBinding("Text", Nothing, "Text"))
        detail.Controls.Add(tbText)
        Bands.Add(detail)
        DataSource = BindingSource1
    End Sub

End Class

''' <summary>The lines of a text report.</summary>
Public Class TextLines
    Inherits ComponentModel.BindingList(Of TextLine)
End Class

''' <summary>One line of a text report.</summary>
Public Class TextLine

    Private ReadOnly mText As String

    Public Sub New(ByVal text As String)
        mText = text
    End Sub

    Public ReadOnly Property Text() As String
        Get
            Return mText
        End Get
    End Property

End Class
