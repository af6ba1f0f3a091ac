''' <summary>
''' The settings dialog's own message box; the dialog creates it and asks through Msg and MsgOk.
''' </summary>
Public Class FormMsgBox
    Inherits System.Windows.Forms.Form
End Class
