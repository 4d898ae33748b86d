' Prepares access to the MCD tables under the registry data folder. AddParameters forces the
' ADSSYS login with an empty password and points Data Source at that folder. Validate checks that
' MCD.ADT exists there, and IndexMCD runs a SQL script from the application folder on the
' connection when it is open. Validate relies on mDataPath, which AddParameters fills, while
' ReadINIFile reduces a file to "PSU" or "CM" without using its section or key.
Imports Advantage.Data.Provider
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports CMLibrary.Database

Partial Public Class Database
    Partial Private Class MCDdb

        Private mNetConnectionBase As String = ""
        Private mNetConnectionString As String = ""
        Private mUserName As String = ""
        Private mPassword As String = ""
        Private mServername As String = ""
        Private mDataPath As String = ""
        Private mNETdbConnection As New AdsConnection()

        ''' <summary>
        ''' Unlike the user and password fields, these clauses are fixed: User ID is always ADSSYS
        ''' and Password always empty, whatever mUserName and mPassword hold. Existing clauses are
        ''' replaced and missing ones appended, so the input should end with ";".
        ''' </summary>
        Private Function AddParameters(ByVal connString As String) As String
            Dim temp As Match
            Dim search As String = ""
            Dim replace As String = ""
            Dim searchRegex As Regex

            replace = "User ID=ADSSYS;"
            searchRegex = New Regex("(User(\s{1})ID=.*?;)", RegexOptions.IgnoreCase)
            temp = searchRegex.Match(connString)

            If temp.Success = True Then
                search = "(User(\s{1})ID=.*?;)"
                ' No "$" doubling is needed here because the replacement is a fixed literal.
                connString = Regex.Replace(connString, search, replace, RegexOptions.IgnoreCase)
            Else
                connString += replace
            End If

            replace = "Password=;"
            searchRegex = New Regex("(Password=.*?;)", RegexOptions.IgnoreCase)
            temp = searchRegex.Match(connString)

            If temp.Success = True Then
                search = "(Password=.*?;)"
                connString = Regex.Replace(connString, search, replace, RegexOptions.IgnoreCase)
            Else
                connString += replace
            End If

            ' The folder is read again from the registry on every call and overwrites any earlier
            ' mDataPath; its trailing backslash is trimmed because the clause adds one back.
            mDataPath = CMRegistry.Instance.RootDataPath.TrimEnd("\")
            replace = "Data Source=" & mDataPath & "\;"
            searchRegex = New Regex("(Data source=.*?;)", RegexOptions.IgnoreCase)
            temp = searchRegex.Match(connString)

            If temp.Success = True Then
                search = "(Data source=.*?;)"
                connString = Regex.Replace(connString, search, replace.Replace("$", "$$"), RegexOptions.IgnoreCase)
            Else
                connString += replace
            End If

            Return connString
        End Function

        ''' <summary>
        ''' Returns False after an error box when MCD.ADT is absent from mDataPath, and True
        ''' otherwise; the box's result is not acted on, so the caller decides what False means. The
        ''' "\MCD.ADT" suffix matches mDataPath as AddParameters stores it, with no trailing
        ''' backslash.
        ''' </summary>
        Public Function Validate() As Boolean

            Dim validmcd As DialogResult
            If Not System.IO.File.Exists(mDataPath & "\MCD.ADT") Then
                validmcd = DevExpress.XtraEditors.XtraMessageBox.Show("Missing MCD database, table MCD.ADT was not found in " + mDataPath + _
                                                                      " folder. Please contact your system administrator to have this " + _
                                                                      "fixed, or click Cancel to exit the program.", "MCD database not found", _
                                                                      MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            Return True

        End Function

        ''' <summary>
        ''' Runs the whole of indexMCD.sql as a single command, so the file must hold what the
        ''' provider accepts in one execution. It returns False without doing anything when the
        ''' connection is missing or not open, and True after the script ran. A missing script
        ''' throws before the Try, and a failing command propagates after the reader and command are
        ''' released.
        ''' </summary>
        Public Function IndexMCD() As Boolean

            If Not mNETdbConnection Is Nothing Then
                If mNETdbConnection.State = ConnectionState.Open Then
                    Dim dir As String = My.Application.Info.DirectoryPath
                    Dim objReader As System.IO.StreamReader
                    objReader = System.IO.File.OpenText(dir + "/indexMCD.sql")
                    Dim indexCommand As AdsCommand = Nothing
                    Try
                    indexCommand = New AdsCommand(objReader.ReadToEnd, mNETdbConnection)
                    indexCommand.ExecuteNonQuery()
                    objReader.Close()
                    ' Window messages are pumped while the connection reports Executing, so the
                    ' interface keeps responding until the command finishes.
                    While mNETdbConnection.State = ConnectionState.Executing
                        System.Windows.Forms.Application.DoEvents()
                    End While
                    indexCommand.Dispose()
                    Finally
                        objReader.Close()
                        If indexCommand IsNot Nothing Then indexCommand.Dispose()
                    End Try
                    Return True
                End If
            End If

            Return False

        End Function

#Region " Read INI File "
        Public Property NetConnectionBase() As String
            Get
                Return mNetConnectionBase
            End Get
            Set(ByVal value As String)
                If Not value = mNetConnectionBase Then
                    mNetConnectionBase = Trim(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The result is "PSU" or "CM" and depends on the last line only.
        ''' </summary>
        Public Sub ReadINIFile(ByVal INIPath As String, ByVal SectionName As String, _
                               ByVal KeyName As String, ByRef KeyValue As String)
            ' SectionName and KeyName are not used, and "PSU" anywhere in the line, in any case,
            ' decides the result: "system=psu2" gives "PSU" and "system=RCM" gives "CM". An empty
            ' file leaves KeyValue unchanged.
            Dim objReader As New System.IO.StreamReader(INIPath)
            Try
            While Not objReader.EndOfStream
                KeyValue = objReader.ReadLine()
                If KeyValue.ToUpper.Contains("PSU") = True Then
                    KeyValue = "PSU"
                Else
                    KeyValue = "CM"
                End If
            End While
            Finally
                objReader.Close()
            End Try
        End Sub

#End Region

    End Class
End Class
