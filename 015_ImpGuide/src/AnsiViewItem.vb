''' <summary>
''' One line of an interchange shown in a grid: its number, its text and what MarkErrors found
''' wrong with it. The error is shown against the Text column.
''' </summary>
Public Class AnsiViewItem
    Implements System.ComponentModel.IDataErrorInfo

    Private ReadOnly mLine As Integer
    Private ReadOnly mText As String
    Private ReadOnly mError As String

    Public Sub New(ByVal line As Integer, ByVal text As String, ByVal [error] As String)
        mLine = line
        mText = text
        mError = If([error], "")
    End Sub

    Public ReadOnly Property Line() As Integer
        Get
            Return mLine
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return mText
        End Get
    End Property

    Public ReadOnly Property [Error]() As String Implements System.ComponentModel.IDataErrorInfo.Error
        Get
            Return mError
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
        Get
            If columnName = "Text" Then Return mError
            Return ""
        End Get
    End Property

End Class
