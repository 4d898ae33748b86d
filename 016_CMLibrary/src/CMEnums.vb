''' <summary>
''' Declares PMSDataType, a set of data-type tags, from Unknown_ through SmallInt_.
''' </summary>
Public Module CMEnums
    Public Enum PMSDataType
        Unknown_
        String_
        Date_
        DateTime_
        Double_
        Boolean_
        Integer_
        SmallInt_
    End Enum
End Module
