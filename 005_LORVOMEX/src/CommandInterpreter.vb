' Turns the argument list given through Args into a user name, a password, connection strings and
' a practice name. Index 0 holds the user name, 1 the password, 2 the practice connection string
' and 3 the shared one. Values are decrypted with ObreNixCryptography, except a practice string
' that already contains CONNECTION_STRING, which is used as it is. Each getter returns an empty
' string when Args is unset or too short. Nothing is cached, so every read parses and decrypts
' again.
Imports PMS
Imports BelriBex
Imports BelriBex.Common
Public Class CommandInterpreter
  Implements ICommandInterpreter

  ''' <summary>
  ''' Set only through Args, and read fresh by every property on each call.
  ''' </summary>
  Private mArgs As ObjectModel.ReadOnlyCollection(Of String)

  Public ReadOnly Property UserName() As String Implements PMS.ICommandInterpreter.UserName
    Get
      If Not mArgs Is Nothing Then
        ' At least three arguments are required even though only index 0 is read, so a list of one
        ' or two still yields an empty string.
        If mArgs.Count >= 3 Then
          Dim dec As New Common.Cryptography.ObreNixCryptography
          Return dec.DecryptText(mArgs(0))
        End If
      End If

      Return ""
    End Get
  End Property

  Public ReadOnly Property Password() As String Implements PMS.ICommandInterpreter.Password
    Get
      If Not mArgs Is Nothing Then
        If mArgs.Count >= 3 Then
          Dim dec As New Common.Cryptography.ObreNixCryptography
          Return dec.DecryptText(mArgs(1))
        End If
      End If

      Return ""
    End Get
  End Property

  Public ReadOnly Property PracticeConnectionString() As String Implements PMS.ICommandInterpreter.PracticeConnectionString
    Get
      If Not mArgs Is Nothing Then
        If mArgs.Count >= 3 Then
          Dim decPracStr As String
          ' An argument that already contains CONNECTION_STRING counts as plain text and skips
          ' decryption.
          If Not String.IsNullOrEmpty(mArgs(2)) AndAlso mArgs(2).Contains(CONNECTION_STRING) Then
            decPracStr = mArgs(2)
            ' Positions are found on an upper-cased copy but removed from the original, so the
            ' match ignores case while the remaining text keeps its casing; the first
            ' PROVIDER_STRING and then the first PROVIDER_STRING_FOXPRO are cut out.
            If decPracStr.ToUpper.Contains(PROVIDER_STRING) Then
              decPracStr = decPracStr.Remove(decPracStr.ToUpper.IndexOf(PROVIDER_STRING, 0), PROVIDER_STRING.Length)
              decPracStr = decPracStr.Remove(decPracStr.ToUpper.IndexOf(PROVIDER_STRING_FOXPRO, 0), PROVIDER_STRING_FOXPRO.Length)
              Return decPracStr
            End If
            Return decPracStr
          End If
          Dim dec As New Common.Cryptography.ObreNixCryptography
          Dim decryptedStr As String = dec.DecryptText(mArgs(2))
          If decryptedStr.ToUpper.Contains(PROVIDER_STRING) Then
            decPracStr = decryptedStr.Remove(decryptedStr.ToUpper.IndexOf(PROVIDER_STRING, 0), PROVIDER_STRING.Length)
            decPracStr = decPracStr.Remove(decPracStr.ToUpper.IndexOf(PROVIDER_STRING_FOXPRO, 0), PROVIDER_STRING_FOXPRO.Length)
            Return decPracStr
          End If
          Return decryptedStr
        End If
      End If

      Return ""
    End Get
  End Property

  Public ReadOnly Property SharedConnectionString() As String Implements PMS.ICommandInterpreter.SharedConnectionString
    Get
      If Not mArgs Is Nothing Then
        ' The shared string sits at index 3, so this property needs four arguments, one more than
        ' the practice values.
        If mArgs.Count >= 4 Then
          Dim dec As New Common.Cryptography.ObreNixCryptography
          Dim decStr As String = dec.DecryptText(mArgs(3))
          If decStr.ToUpper.Contains(PROVIDER_STRING) Then
            Dim decRems As String = decStr.Remove(decStr.ToUpper.IndexOf(PROVIDER_STRING, 0), PROVIDER_STRING.Length)
            decRems = decRems.Remove(decRems.ToUpper.IndexOf(PROVIDER_STRING_FOXPRO, 0), PROVIDER_STRING_FOXPRO.Length)
            Return decRems
          End If
          Return decStr
        End If
      End If

      Return ""
    End Get
  End Property

  ''' <summary>
  ''' Unlike PracticeConnectionString, this always decrypts and never strips provider text; it only
  ''' prefixes CONNECTION_STRING when the decrypted text lacks PROVIDER_STRING.
  ''' </summary>
  Public ReadOnly Property PracticeConnectionStringRaw() As String Implements PMS.ICommandInterpreter.PracticeConnectionStringRaw
    Get
      Dim additionalReturn As String = ""
      If Not mArgs Is Nothing Then
        If mArgs.Count >= 3 Then
          Dim dec As New Common.Cryptography.ObreNixCryptography
          additionalReturn = dec.DecryptText(mArgs(2))
          If Not additionalReturn.ToUpper.Contains(PROVIDER_STRING) Then
            additionalReturn = CONNECTION_STRING & additionalReturn
          End If
        End If
      End If
      Return additionalReturn
    End Get
  End Property

  ''' <summary>
  ''' Same rule as PracticeConnectionStringRaw, applied to index 3 and requiring four arguments.
  ''' </summary>
  Public ReadOnly Property SharedConnectionStringRaw() As String Implements PMS.ICommandInterpreter.SharedConnectionStringRaw
    Get
      Dim additionalReturn As String = ""
      If Not mArgs Is Nothing Then
        If mArgs.Count >= 4 Then
          Dim dec As New Common.Cryptography.ObreNixCryptography
          additionalReturn = dec.DecryptText(mArgs(3))
          If Not additionalReturn.ToUpper.Contains(PROVIDER_STRING) Then
            additionalReturn = CONNECTION_STRING & additionalReturn
          End If
        End If
      End If
      Return additionalReturn
    End Get
  End Property

  Public ReadOnly Property PracticeName() As String Implements PMS.ICommandInterpreter.PracticeName
    Get
      If Not mArgs Is Nothing Then
        If mArgs.Count >= 3 Then
          Dim dec As New Common.Cryptography.ObreNixCryptography
          Dim decPracStr As String = dec.DecryptText(mArgs(2))
          If Not String.IsNullOrEmpty(mArgs(2)) AndAlso mArgs(2).Contains(CONNECTION_STRING) Then
            decPracStr = mArgs(2)
          End If
          ' The string is split on semicolons, and the first part starting with DATA_PATH
          ' (ignoring case) gives the path after its first "="; for example, a part ending in
          ' "=C:\Data" yields C:\Data.
          Dim pPs As String() = decPracStr.Split(";"c)
          Dim myPath As String = ""
          For Each part As String In pPs
            If part.StartsWith(DATA_PATH, StringComparison.InvariantCultureIgnoreCase) Then
              myPath = part.Substring(part.IndexOf("=") + 1)
              Exit For
            End If
          Next

          ' Without a data path there is nothing to look up in the practice list.
          If String.IsNullOrEmpty(myPath) Then
            Return ""
          End If

          ' Returns the DataSetName of the first practice whose DataPath matches the path,
          ' ignoring case; an empty string is returned if none matches.
          Dim pList As PMSPracticeList = PMSPracticeList.GetList("")
          For Each p As PMSPractice In pList
            If p.DataPath.ToUpper = myPath.ToUpper Then
              Return p.DataSetName
            End If
          Next
        End If
      End If

      Return ""
    End Get
  End Property

  ''' <summary>
  ''' The setter stores the list as given, without checking its length or content.
  ''' </summary>
  Public Property Args() As System.Collections.ObjectModel.ReadOnlyCollection(Of String) Implements PMS.ICommandInterpreter.Args
    Get
      Return mArgs
    End Get
    Set(ByVal value As System.Collections.ObjectModel.ReadOnlyCollection(Of String))
      mArgs = value
    End Set
  End Property


End Class
