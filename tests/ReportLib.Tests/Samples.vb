Imports System.Text
Imports CMLibrary
Imports ReportLib

''' <summary>Small received reports, as a payer or clearinghouse sends them, and their opening.</summary>
Friend Module Samples

    Public Function Descriptor(ByVal fileType As String) As ReportDescriptor
        Dim rd As New ReportDescriptor
        rd.FileName = "report." & fileType
        rd.FileType = fileType
        Return rd
    End Function

    ''' <summary>Opens the report silently (ReportLib hands it to the posting manager) and returns its descriptor.</summary>
    Public Function Open(ByVal text As String, ByVal rd As ReportDescriptor, Optional ByVal receiver As String = "") As ReportDescriptor
        Using stream As New AnsiInboundStream
            stream.ParentDescriptor = rd
            Dim bytes As Byte() = Encoding.Default.GetBytes(text)
            stream.Write(bytes, 0, bytes.Length)
            stream.ViewReport(True, receiver)
        End Using
        Return rd
    End Function

    ''' <summary>Opens a machine response silently, as Open does an X12 report, and returns its descriptor.</summary>
    Public Function OpenResponse(ByVal text As String, ByVal rd As ReportDescriptor) As ReportDescriptor
        Using stream As New MachineInboundStream
            stream.ParentDescriptor = rd
            Dim bytes As Byte() = Encoding.Default.GetBytes(text)
            stream.Write(bytes, 0, bytes.Length)
            stream.ViewReport(True)
        End Using
        Return rd
    End Function

    Private Const Envelope As String = "ISA*00*          *00*          *ZZ*ACMEPAYER      *ZZ*MAINST         *200105*1200*^*00501*000000001*0*P*:~" & vbCrLf

    Private Function Interchange(ByVal group As String, ByVal body As String) As String
        Return Envelope & "GS*" & group & "*ACMEPAYER*MAINST*20200105*1200*1*X*005010~" & vbCrLf & body &
            "SE*20*0001~" & vbCrLf & "GE*1*1~" & vbCrLf & "IEA*1*000000001~" & vbCrLf
    End Function

    ''' <summary>A check of 150.00: a claim paid 160.00 on two lines, less a 10.00 provider-level adjustment.</summary>
    Public ReadOnly Remit As String = Interchange("HP",
        "ST*835*0001~BPR*I*150.00*C*CHK************20200105~TRN*1*CHK123*1ACME~" &
        "N1*PR*ACME INSURANCE~N1*PE*MAIN STREET CLINIC*XX*1234567893~LX*1~" &
        "CLP*1042-BCBS*1*200.00*160.00**12*PAYERCLM1*11~NM1*QC*1*DOE*JOHN****MI*W123~DTM*232*20191215~" &
        "SVC*HC:99213:25*120.00*100.00**1~DTM*472*20191216~CAS*CO*45*20.00~REF*6R*777~LQ*HE*N130~" &
        "SVC*HC:85025*80.00*60.00**1~CAS*PR*1*15.00**2*5.00~" &
        "PLB*1234567893*20191231*PER:C100*10.00~")

    Public ReadOnly Status As String = Interchange("HN",
        "ST*277*0001*005010X212~BHT*0010*08*1*20200105*1200*DG~" &
        "HL*1**20*1~NM1*PR*2*ACME INSURANCE*****PI*12345~" &
        "HL*2*1*21*1~NM1*41*2*MAIN STREET CLINIC*****46*S123~" &
        "HL*3*2*19*1~NM1*1P*2*MAIN STREET CLINIC*****XX*1234567893~" &
        "HL*4*3*22*0~NM1*IL*1*DOE*JOHN****MI*W123~TRN*2*1042~STC*A1:20:PR*20200102**200.00~" &
        "SVC*HC:99213*120.00*0~STC*F2:88*20200102~")

    Public ReadOnly Eligibility As String = Interchange("HB",
        "ST*271*0001*005010X279A1~BHT*0022*11*1*20200105*1200~" &
        "HL*1**20*1~NM1*PR*2*ACME INSURANCE*****PI*12345~" &
        "HL*2*1*21*1~NM1*1P*2*MAIN STREET CLINIC*****XX*1234567893~" &
        "HL*3*2*22*1~TRN*2*5501*9MAINST~NM1*IL*1*DOE*JOHN****MI*W123~REF*EJ*C100~EB*1**30~MSG*PLAN ACTIVE~" &
        "HL*4*3*23*0~TRN*2*5502*9MAINST~NM1*03*1*DOE*JANE~AAA*N**67*C~")

    ''' <summary>The acknowledgement of group 17: its first claim file accepted, its second rejected.</summary>
    Public ReadOnly Acknowledgement As String = Interchange("FA",
        "ST*999*0001*005010X231A1~AK1*HC*17*005010X222A1~AK2*837*0001~IK5*A~AK2*837*0002~IK5*R*5~AK9*P*2*2*1~")

    Public ReadOnly MachineResponse As String =
        "MRR|F0042" & vbCrLf & "PAYER|12345|ACME INSURANCE" & vbCrLf & "CLAIM|1042|A" & vbCrLf & "CLAIM|1043|R" & vbCrLf

End Module
