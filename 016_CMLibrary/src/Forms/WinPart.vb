Imports System.ComponentModel

''' <summary>
''' The base of every panel the main window hosts (missing from the tree; written from its users in
''' 002, 013 and 019). A panel says whether it holds unsaved changes (IsDirty), may refuse to close
''' (CancelClose) and asks its host to close it with CloseMe, which raises CloseWinPart. The host
''' raises CurrentPrincipalChanged through OnCurrentPrincipalChanged when the user changes.
''' </summary>
Public Class WinPart
    Inherits DevExpress.XtraEditors.XtraUserControl

    Public Event CloseWinPart As EventHandler
    Public Event CurrentPrincipalChanged As EventHandler

    Private mGlyph As Image

    ''' <summary>The image the host shows for the panel.</summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Glyph() As Image
        Get
            Return mGlyph
        End Get
        Set(ByVal value As Image)
            mGlyph = value
        End Set
    End Property

    ''' <summary>What tells one panel from another of the same kind.</summary>
    Protected Overridable Function GetIdValue() As Object
        Return Me.GetType.FullName
    End Function

    <Browsable(False)>
    Public Overridable ReadOnly Property IsDirty() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>True keeps the panel open.</summary>
    Public Overridable Function CancelClose() As Boolean
        Return False
    End Function

    Public Overridable Sub CloseMe()
        RaiseEvent CloseWinPart(Me, EventArgs.Empty)
    End Sub

    Public Sub OnCurrentPrincipalChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent CurrentPrincipalChanged(sender, e)
    End Sub

    Public Overrides Function ToString() As String
        Return CStr(GetIdValue())
    End Function

End Class
