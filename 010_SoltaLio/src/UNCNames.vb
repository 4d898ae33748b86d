Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions

Public Module UNCNames
    Private Declare Auto Function WNetGetConnection Lib "mpr.dll" (ByVal localName As String, ByVal remoteName As System.Text.StringBuilder, ByRef remoteSize As Integer) As Integer

    ''' <summary>
    ''' Returns the network form of a path on a mapped drive. Any path it cannot map comes back
    ''' unchanged.
    ''' </summary>
    Public Function GetUNC(ByVal Pathname As String) As System.Text.StringBuilder
        Dim sDrive As String
        Dim sUNC As System.Text.StringBuilder
        Dim sPath As String
        Dim i As Integer


        'Construct a string that will receive the UNC name
        sUNC = New System.Text.StringBuilder(300)

        'Assign the number of characters reserved for the string to a variable
        i = sUNC.Capacity

        'Check if you pass an empty string to the function
        If String.IsNullOrEmpty(Pathname) OrElse Pathname.Length < 2 Then
            sUNC.Append(Pathname)
            Return sUNC
        End If

        'Get the pathname's drive
        sDrive = Regex.Match(Pathname, "^[a-zA-Z]:").ToString

        'Check if you pass an invalid drive param to the function
        If String.IsNullOrEmpty(sDrive) Then
            sUNC.Append(Pathname)
            Return sUNC
        End If

        sPath = ""
        ' Drops the first two characters, the drive and colon, so the rest can follow the share
        ' name: "X:\data\a.mdb" gives "\data\a.mdb".
        If Pathname.Length > 2 Then
            sPath = Pathname.Substring(2)
        End If

        ' The return code is ignored. Only an empty builder afterwards is taken as "no network
        ' path".
        WNetGetConnection(sDrive, sUNC, i)

        If (sUNC.Length = 0) Then
            sUNC.Append(Pathname)
        Else
            sUNC.Append(sPath)
        End If

        Return sUNC

    End Function

End Module
