''' <summary>
''' Bindable list of AnsiViewItem objects that reports a collection-wide error by joining every
''' item's Error text, while reporting no per-column errors.
''' </summary>
Public Class AnsiViewItems
    Inherits System.ComponentModel.BindingList(Of AnsiViewItem)
    Implements System.ComponentModel.IDataErrorInfo

#Region "Data Binding Error checking"

    Public ReadOnly Property [Error]() As String Implements System.ComponentModel.IDataErrorInfo.Error

        Get
            Dim result As String = ""
            For Each item As AnsiViewItem In Me

                If Not String.IsNullOrEmpty(item.Error) Then
                    ' Each non-empty message ends with CR LF, so two failing items give two lines
                    ' plus a trailing line break.
                    result += (item.Error + ChrW(13) & ChrW(10))
                End If

            Next
            Return result
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item1(ByVal columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
        Get
            ' Returns an empty string for any column name, meaning no error under IDataErrorInfo.
            Return ""
        End Get
    End Property

#End Region

End Class
