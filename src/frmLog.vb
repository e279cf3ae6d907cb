' Shows a log file's text in a modal dialog, falling back to an empty view when the file is
' missing.
Imports System.Windows.Forms

Public Class frmLog
    Public Sub Display(ByVal FileName As String)

        ' Without this check, a missing file would make LoadFile fail; clearing also drops text
        ' left over from an earlier display.
        If IO.File.Exists(FileName) Then
            Me.RichTextBox1.LoadFile(FileName)
        Else
            Me.RichTextBox1.Clear()
        End If
        Me.ShowDialog()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Escape closes the dialog.
    ''' </summary>
    Private Sub frmLog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class
