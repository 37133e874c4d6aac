''' <summary>
''' Menu handlers that pass the path chosen in the open dialog to decode.read_file and the path
''' chosen in the save dialog to encode.write_file; a cancelled dialog does nothing.
''' </summary>
Public Class Form1

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then decode.read_file(OpenFileDialog1.FileName)
    End Sub

    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then encode.write_file(SaveFileDialog1.FileName)
    End Sub
End Class
