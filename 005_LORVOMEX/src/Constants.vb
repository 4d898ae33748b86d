' Values that LORVOMEX's files name without defining them (they were not in the tree).

''' <summary>The parts of a connection string that CommandInterpreter reads from the command line.</summary>
Public Module CommandLineConstants

    ''' <summary>
    ''' The provider part of a practice connection string on the command line. A string holding it
    ''' is plain text; CommandInterpreter removes PROVIDER_STRING and then PROVIDER_STRING_FOXPRO
    ''' from it, both compared upper-case.
    ''' </summary>
    Public Const CONNECTION_STRING As String = "Provider=VFPOLEDB.1;"
    Public Const PROVIDER_STRING As String = "PROVIDER="
    Public Const PROVIDER_STRING_FOXPRO As String = "VFPOLEDB.1;"
    ''' <summary>The part of a connection string that names the practice's data folder.</summary>
    Public Const DATA_PATH As String = BelriBex.Common.EMwdblistColumns.DATA_PATH

End Module

''' <summary>Filters of Payers.GetPayers: ListByCode lists the payer with one insurance code.</summary>
Public NotInheritable Class ECode
    Public Const ListByCode As String = "Value"
End Class

''' <summary>What Posting.SearchInsuranceCode looks up; anything but "Primary" searches the receiver's codes.</summary>
Public Enum InsuranceCodeResults
    InsuranceCode
End Enum

''' <summary>
''' The names of Receiver.ClaimNumberFormat that say where a remittance (835) carries the claim
''' number in CLP01 (PostingRem.FindRemitService).
''' </summary>
Public NotInheritable Class R835ClaimNumberFormat
    ''' <summary>The first run of digits anywhere.</summary>
    Public Const ClaimNumber As String = "Claim Number"
    ''' <summary>No claim number; the whole CLP01 is compared with the chart number.</summary>
    Public Const FirstCLPWord As String = "First CLP Word"
    ''' <summary>The digits at the start, before a dash.</summary>
    Public Const DigitsAtStart As String = "Digits At Start"
    ''' <summary>The digits at the end.</summary>
    Public Const DigitsAtEnd As String = "Digits At End"
End Class
