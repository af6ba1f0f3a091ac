' Stand-in for the buffer editor UP2013EDIT (not to be had): loads a file into buffer N
' (Buffer<N>.buf in the options' BufferPath) and marks BufferChanged(N).
Imports System.IO
Imports UP2013Module.ModuleDLL

Namespace UP2013EDIT
    Public Class FormEdit
        Inherits Form
        Private mOpt As gOptionStructure
        Public WithEvents NumericBuffer As New NumericUpDown With {.Left = 10, .Top = 10, .Width = 50, .Maximum = 8}
        Public WithEvents TextFile As New TextBox With {.Left = 70, .Top = 10, .Width = 250}
        Public WithEvents ButtonBrowse As New Button With {.Text = "...", .Left = 325, .Top = 9, .Width = 30}
        Public WithEvents ButtonLoad As New Button With {.Text = "载入", .Left = 10, .Top = 45, .Width = 90}
        Public WithEvents ButtonClose As New Button With {.Text = "关闭", .Left = 110, .Top = 45, .Width = 90}
        Public BufferChanged(8) As Boolean

        Public Sub New()
            Text = "Buffer"
            ClientSize = New Size(365, 85)
            Controls.AddRange(New Control() {NumericBuffer, TextFile, ButtonBrowse, ButtonLoad, ButtonClose})
        End Sub
        Public WriteOnly Property Dev As gDeviceStructure
            Set(ByVal value As gDeviceStructure)
            End Set
        End Property
        Public WriteOnly Property Opt As gOptionStructure
            Set(ByVal value As gOptionStructure)
                mOpt = value
            End Set
        End Property
        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            BufferChanged = New Boolean(8) {}
            MyBase.OnShown(e)
        End Sub
        Private Sub ButtonBrowse_Click(sender As Object, e As EventArgs) Handles ButtonBrowse.Click
            Using d As New OpenFileDialog
                If d.ShowDialog(Me) = DialogResult.OK Then TextFile.Text = d.FileName
            End Using
        End Sub
        Private Sub ButtonLoad_Click(sender As Object, e As EventArgs) Handles ButtonLoad.Click
            Dim n As Integer = CInt(NumericBuffer.Value)
            File.Copy(TextFile.Text, mOpt.BufferPath & "\Buffer" & n & ".buf", True)
            BufferChanged(n) = True
        End Sub
        Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
            Close()
        End Sub
    End Class
End Namespace
