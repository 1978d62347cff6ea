' Written for the build (the first commit has no frmEtaGiaTBMay / frmZendariaGiaTBMay / frmEtaGiaTBList): the
' dialogs that hand an average price file to the price sheets, in their plainest working form. There is no price
' server here: the user picks a price file of the given extension (fileExt) and the sheet applies it
' (ApGiaSelectedEvent / ApGiaMinEvent / ApGiaMaxEvent with the file's path).
Imports System.Windows.Forms

Public Class frmEtaGiaTBMay
    Inherits Form

    Public Event ApGiaSelectedEvent(ByVal file As String)

    ''' <summary>Extension of the price files offered (GCM machines, GNC labour, GVL materials).</summary>
    Friend fileExt As String = "GCM"

    Protected Function ChonFile() As String
        Using op As New OpenFileDialog
            op.Filter = "File giá (*." & fileExt & ")|*." & fileExt & "|Tất cả (*.*)|*.*"
            If op.ShowDialog() = DialogResult.OK Then Return op.FileName
        End Using
        Return ""
    End Function

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Dim f As String = ChonFile()
        If f <> "" Then
            DialogResult = DialogResult.OK
            RaiseEvent ApGiaSelectedEvent(f)
        Else
            DialogResult = DialogResult.Cancel
        End If
        Close()
    End Sub
End Class

Public Class frmZendariaGiaTBMay
    Inherits frmEtaGiaTBMay
End Class

''' <summary>The materials' dialog: the lowest (Min) or highest (Max) price of the chosen file.</summary>
Public Class frmEtaGiaTBList
    Inherits Form

    Public Event ApGiaMinEvent(ByVal file As String)
    Public Event ApGiaMaxEvent(ByVal file As String)
    ''' <summary>Average prices by material code, chosen one by one.</summary>
    Public Event ApGiaSelectedEvent(ByVal htGiaTBs As Hashtable)

    ''' <summary>Codes of the materials the sheet wants priced.</summary>
    Friend MSVTs As List(Of String)

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Using op As New OpenFileDialog
            op.Filter = "File giá (*.GVL;*.xls;*.xlsx)|*.GVL;*.xls;*.xlsx|Tất cả (*.*)|*.*"
            If op.ShowDialog() = DialogResult.OK Then
                Select Case MessageBox.Show("Áp giá thấp nhất (Yes) hay cao nhất (No)?", "Giá TB", MessageBoxButtons.YesNoCancel)
                    Case DialogResult.Yes : RaiseEvent ApGiaMinEvent(op.FileName)
                    Case DialogResult.No : RaiseEvent ApGiaMaxEvent(op.FileName)
                End Select
            End If
        End Using
        Close()
    End Sub
End Class
