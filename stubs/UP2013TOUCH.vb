' Stand-in for the contact form UP2013TOUCH (not to be had): shows each socket's contact from
' the driver's contact text, with a button that ignores bad contact (Ok) and one that cancels.
Imports UP2013Module.ModuleDLL

Namespace UP2013TOUCH
    Public Class FormTouch
        Inherits Form
        Private mOk As Boolean
        Private mCancelPressed As Boolean
        Private ReadOnly mSockets(8) As Label
        Public WithEvents ButtonOk As New Button With {.Text = "忽略", .Left = 10, .Top = 80, .Width = 90}
        Public WithEvents ButtonCancel As New Button With {.Text = "取消", .Left = 110, .Top = 80, .Width = 90}

        Public Sub New()
            Text = "Touch"
            ClientSize = New Size(330, 115)
            For i As Integer = 0 To 8
                mSockets(i) = New Label With {.Left = 10 + 35 * i, .Top = 20, .Width = 33, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter, .BorderStyle = BorderStyle.FixedSingle}
                Controls.Add(mSockets(i))
            Next
            Controls.Add(ButtonOk)
            Controls.Add(ButtonCancel)
        End Sub
        Public Property Cancel As Boolean
        Public ReadOnly Property Ok As Boolean
            Get
                Return mOk
            End Get
        End Property
        Public WriteOnly Property Dev As gDeviceStructure
            Set(ByVal value As gDeviceStructure)
            End Set
        End Property
        Public WriteOnly Property Opt As gOptionStructure
            Set(ByVal value As gOptionStructure)
            End Set
        End Property
        ''' <summary>
        ''' ts: four characters a socket, FFFF in contact; a tenth group FFFF ends the wait. The
        ''' caller clears Cancel before each call and reads it after, so a press shows up here.
        ''' </summary>
        Public Sub Display(ByVal ts As String)
            If mCancelPressed Then
                mCancelPressed = False
                Cancel = True
            End If
            If ts Is Nothing OrElse ts.Length < 36 Then Return
            For i As Integer = 0 To 8
                Dim ok As Boolean = ts.Substring(4 * i, 4) = "FFFF"
                mSockets(i).Text = "#" & (i + 1) & vbCrLf & If(ok, "OK", "NG")
                mSockets(i).BackColor = If(ok, Color.LightGreen, Color.LightPink)
            Next
            If ts.Length >= 40 AndAlso ts.Substring(36, 4) = "FFFF" Then Hide()
        End Sub
        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            If Visible Then mOk = False
            MyBase.OnVisibleChanged(e)
        End Sub
        Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click
            mOk = True
            Hide()
        End Sub
        Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
            mCancelPressed = True
            Hide()
        End Sub
    End Class
End Namespace
