' Stand-in for the programmer's shared module UP2013Module (not to be had): the structures,
' result and colour codes, the base folder and the message boxes that GALNEVIA uses.
Namespace UP2013Module
    Public Module ModuleDLL
        ''' <summary>
        ''' The programmer's base folder (DAT, BUF, INI, LOG), taken from the environment variable
        ''' GCBASEPATH; the working folder when it is unset.
        ''' </summary>
        Public ReadOnly Property gcBasePath As String
            Get
                Dim p As String = Environment.GetEnvironmentVariable("GCBASEPATH")
                If String.IsNullOrEmpty(p) Then p = Environment.CurrentDirectory
                Return p.TrimEnd("\"c, "/"c)
            End Get
        End Property

        Public Enum gRes
            Pass = 1
            Done = 1
            KR_OK = 1
            gResOK = 1
            Ok = 1
            Success = 1
            Fail = 2
            cancel = 3
            E_CHECKSUM_ERROR = 4
            Warning = 5
            blank = 6
            Programming = 7
            ErrorByJiChuang = 8
            ErrorByUnTouch = 9
            TouchOk = 10
            TouchNg = 11
            [Nothing] = 12
            Na = 13
            progress = &H80
            disable = 254
            notReady = 255
        End Enum

        Public Enum gColor
            Black = 0
            Red
            Green
            Yellow
            SkyBlue
            Gray
            Blue
            ErrorByTouch
            ErrorByParSoft
            Cancel
            No1
            rgBlack
        End Enum

        Public Structure gDeviceStructure
            Public Md As Integer
            Public types As String
            Public Manu As String
            Public Device As String
            Public Package As String
            Public Adapter As String
            Public BlockFormat As String
            Public IdManuNand As String
            Public IdDevNand As String
            Public IdManuNor As String
            Public SizeAll As Long
            Public SizeNand() As Long
            Public SizeNor() As Long
            Public SizeNandMain() As Long
            Public SizeNandSpare() As Long
            Public SizeNandPage() As Long
            Public SizeNandBlock() As Long
            Public SizeNandBlockSum() As Long
            Public BwNand() As Integer
        End Structure

        Public Structure gOptionStructure
            Public AppId As Integer
            Public MdNc() As Integer
            Public Language As String
            Public BufferPath As String
            Public LogPath As String
            Public FileName() As String
            Public ImageName As String
            Public ProjectName As String
            Public NoneBuffer As Boolean
            Public ChecksumValue() As String
            Public ChecksumAlgo As String
            Public SelectArea() As Boolean
            Public MassMode As Boolean
            Public CheckTouch As Boolean
            Public CheckShort As Boolean
            Public Alarm As Boolean
            Public Beep As Boolean
            Public StartByAuto As Boolean
            Public StartByWait As Boolean
            Public StartByWaitTimes As Integer
            Public PulseNand As Integer
            Public TimeOutNand As Integer
            Public TimeEraseNand As Integer
            Public Vcc As Integer
            Public VccQ As Integer
            Public VccIO As Integer
            Public Vpp As Integer
            Public Vcce As Integer
            Public Vccqe As Integer
            Public MaxMa As Integer
            Public MaxMaEn As Boolean
            Public VccCheckEn As Boolean
            Public VccqCheckEn As Boolean
            Public VppCheckEn As Boolean
            Public UsbAddress As Byte
        End Structure

        Public Structure gReportStructure
            Public AppId As Integer
            Public Oper As String
            Public OperByUpMain As String
            Public Res() As gRes
            Public ResAll As gRes
            Public Tip() As String
            Public TipAll As String
            Public Info As String
            Public Log As String
            Public Color As gColor
            Public Prog As Integer
            Public ProgText As String
            Public Times As Single
            Public TotalTimes As Integer
            Public Ts As String
            Public Md As Integer
            Public MdNc As Integer
            Public MdStart As Integer
            Public Rmd As Integer
            Public TouchOk As Integer
            Public MassMode As Boolean
            Public CommError As Boolean
            Public StartByAuto As Integer
            Public RetryByAuto As Integer
            Public VerifyByAuto As Integer
            Public StopByAuto As Boolean
            Public RunByStart As Integer
            Public RunByRetry As Integer
            Public RunByVerify As Integer
        End Structure

        Public Structure gPartStructure
            Public ParAddrFile(,) As Long
            Public ParAddrCard(,) As Long
            Public ParAddrChip(,) As Long
            Public ParSize(,) As Long
            Public ParCheckSum(,) As Long
            Public DataSize() As Long
            Public AreaCheckSum() As Long
            Public ParType As String
        End Structure
    End Module

    ''' <summary>
    ''' Message boxes. Msg asks Yes/No and returns True for Yes.
    ''' </summary>
    Public Module Msg
        Public Function Msg(ByVal text As String, ByVal question As String) As Boolean
            Using f As New FormMsg(text & vbCrLf & vbCrLf & question, True)
                Return f.ShowDialog() = DialogResult.Yes
            End Using
        End Function
        Public Sub MsgOk(ByVal text As String, ByVal title As String)
            Using f As New FormMsg(text, False)
                f.Text = title
                f.ShowDialog()
            End Using
        End Sub
    End Module
    Public Class FormMsg
        Inherits Form
        Public ReadOnly ButtonYes As New Button With {.Left = 200, .Top = 130, .Width = 85}
        Public ReadOnly ButtonNo As New Button With {.Text = "否", .Left = 290, .Top = 130, .Width = 85, .DialogResult = DialogResult.No}
        Public Sub New(ByVal text As String, ByVal yesNo As Boolean)
            ClientSize = New Size(385, 165)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            Controls.Add(New Label With {.Text = text, .Left = 10, .Top = 10, .Width = 365, .Height = 110})
            ButtonYes.Text = If(yesNo, "是", "确定")
            ButtonYes.DialogResult = If(yesNo, DialogResult.Yes, DialogResult.OK)
            Controls.Add(ButtonYes)
            If yesNo Then Controls.Add(ButtonNo)
        End Sub
    End Class
End Namespace
