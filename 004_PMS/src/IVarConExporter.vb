''' <summary>
''' Exporter dialog reached through ShowDialog, which returns a Windows Forms DialogResult.
''' </summary>
Public Interface IVarConExporter
    Function ShowDialog() As System.Windows.Forms.DialogResult
End Interface
