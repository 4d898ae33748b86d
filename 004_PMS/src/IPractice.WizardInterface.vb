Imports System.Windows.Forms

''' <summary>
''' Abstract Interface for creating a wizard to create the initial
''' practice, including the database (practice) and the most recent
''' patch level.
''' </summary>
''' <remarks></remarks>
Public Interface IPracticeWizard

   ''' <summary>
   ''' ShowDialog returns the Windows Forms DialogResult for the caller to inspect.
   ''' </summary>
   Function ShowDialog() As DialogResult

End Interface
