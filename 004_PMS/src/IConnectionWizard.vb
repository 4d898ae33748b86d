' Connection wizard reached through ShowDialog, which returns a Windows Forms DialogResult.
Imports System.Windows.Forms

Public Interface IConnectionWizard

   Function ShowDialog() As DialogResult

End Interface
