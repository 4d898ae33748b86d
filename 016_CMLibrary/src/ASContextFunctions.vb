''' <summary>
''' The values 005's remittance posting (Posting.vb) works with: who is liable for a remitted
''' amount (the same letters Posting.FindServices writes: P, S, T, U) and where a claim number stands in a
''' patient account number. The module was not in the tree.
''' </summary>
Public Module ASContextFunctions

    ''' <summary>Not worked out yet: a claim no payer level matched ends as "UK".</summary>
    Public Const cLIAB As String = ""
    Public Const cPRIM As String = "P"
    Public Const cSEC As String = "S"
    Public Const cTERT As String = "T"
    Public Const cUNKNOWN As String = "U"
    ''' <summary>The provider (a provider-level adjustment).</summary>
    Public Const cPROV As String = "PR"
    ''' <summary>No one: nothing is owed.</summary>
    Public Const cNA As String = "N"

    ''' <summary>The claim number in a patient account number (CLP01): its first run of digits.</summary>
    Public Const rePatientAccountNo As String = "\d+"

End Module

''' <summary>The names of the two EOB tables the claim runners add (EOB.TableName).</summary>
Public NotInheritable Class CustomTableNames
    Public Const ClaimEOB As String = "ClaimEOB"
    Public Const ServiceEOB As String = "ServiceEOB"
End Class
