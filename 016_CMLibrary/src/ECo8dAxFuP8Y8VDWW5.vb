''' <summary>
''' Stand-in for the obfuscator's string decoder that Database.Connections.vb calls for its hidden literals
''' (ECo8dAxFuP8Y8VDWW5.f.Ygi2Fh0hm(n)) and for the administrator password (apwS()). The real
''' decoder and its encoded data are not in the tree. This one decodes NOTHING: every call returns
''' an empty string. What depends on it: the user names and passwords of the CMDBList, CM and MCD
''' connections (the Advantage stand-in ignores them, so the connections still open), the text of
''' two connection errors, the PMS versions, name, id and file names of the PMS schema catalogue
''' (PMSSchema, GeneratePMSSchema) and the table and band names in AddTables/AddObjectColumns.
''' </summary>
Friend NotInheritable Class ECo8dAxFuP8Y8VDWW5
    Friend NotInheritable Class f
        Friend Shared Function Ygi2Fh0hm(ByVal index As Integer) As String
            Return String.Empty
        End Function
    End Class
End Class

Friend Module HiddenStrings
    ''' <summary>The hidden administrator password: decodes nothing, returns "".</summary>
    Friend Function apwS() As String
        Return String.Empty
    End Function
End Module
