''' <summary>
''' Warning box of the settings dialog: shows Info, with an optional list, and tells which button
''' closed it. Lock leaves no way out but the buttons.
''' </summary>
Public Class FormInfo
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabelInfo As New Label With {.Left = 12, .Top = 12, .Width = 360, .Height = 80}
    Friend WithEvents ListInfo As New ListBox With {.Left = 12, .Top = 95, .Width = 360, .Height = 80}
    Friend WithEvents ButtonYes As New Button With {.Text = "是", .Left = 196, .Top = 185, .Width = 85}
    Friend WithEvents ButtonOk As New Button With {.Text = "确定", .Left = 287, .Top = 185, .Width = 85}
    ''' <summary>
    ''' mYes and mOk start False and are set only by their own button's Click handler, so both read
    ''' False unless one of the two buttons closed the form.
    ''' </summary>
    Dim mYes As Boolean = False
    Dim mOk As Boolean = False

    Public Sub New()
        ' The client area fits the fixed layout: the buttons end at x 287 + 85 = 372 and y 185
        ' plus the default button height, and the list ends at y 95 + 80 = 175.
        Me.ClientSize = New Size(384, 220)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Controls.AddRange(New Control() {LabelInfo, ListInfo, ButtonYes, ButtonOk})
    End Sub
    Public WriteOnly Property Info() As String
        Set(ByVal value As String)
            LabelInfo.Text = value
        End Set
    End Property
    Public WriteOnly Property Lock() As Boolean
        Set(ByVal value As Boolean)
            ' Setting Lock to True clears ControlBox, which removes the title-bar buttons.
            Me.ControlBox = Not value
        End Set
    End Property
    Public WriteOnly Property ListVisible() As Boolean
        Set(ByVal value As Boolean)
            ' Hiding the list leaves its area blank, because no control moves to fill it.
            ListInfo.Visible = value
        End Set
    End Property
    Public ReadOnly Property Yes() As Boolean
        Get
            Return mYes
        End Get
    End Property
    Public ReadOnly Property Ok() As Boolean
        Get
            Return mOk
        End Get
    End Property
    Private Sub ButtonYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonYes.Click
        ' The flag is set before Close, so a caller that reads Yes once ShowDialog returns sees
        ' True.
        mYes = True
        Me.Close()
    End Sub
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        mOk = True
        Me.Close()
    End Sub
End Class
