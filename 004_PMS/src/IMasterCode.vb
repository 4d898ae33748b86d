''' <summary>
''' Contract with a Load step and a ShowMe call returning a Windows Forms DialogResult.
''' </summary>
Public Interface IMasterCode
   Function ShowMe() As System.Windows.Forms.DialogResult
   Sub Load()
End Interface
