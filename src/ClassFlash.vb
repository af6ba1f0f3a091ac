' Wraps a NAND driver object, keeping device and option settings in step with it, and turns a
' shared Report2 record into delimited status messages raised through ReportFlash. The Report
' helpers fill Report2's Info, Log, Color, Tip and result fields, call Report to serialize and
' raise them, and then mostly set Oper to "Programming". Report clears the per-message text and
' resets unfinished results after each send. Per-socket results occupy slots 0 to 7, and bit i of
' the MdNc mask marks socket i as disabled. Opt should be set before any report is built, because
' its setter sizes the Res and Tip arrays and picks the language.
Option Explicit On
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports UP2013Module

Partial Friend Class ClassFlash
#Region "类结构变量,事件"
    Private mSpiReg(63) As Byte
    Private mIdm(7) As String
    Private mIdv(7) As String
    Private mPsn(7) As String
    Private BadBlockTable() As Byte
    Private mBadBlocks(7) As Integer
    Private mParData00FF01(7, 0) As Integer
    Private mCid(7) As String
    Private mCidOld(7) As String
    Private mMdErrorByCid As Integer
    Private mMdErrorByOtp As Integer
    Private mMdErrorByBlank As Integer
    Private mMdStopByNgCont(7) As Integer
    Private mErrorByAdapter As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so that ReportDll below can handle the driver's ReportDll event and pass
    ''' its text on unchanged through ReportFlash.
    ''' </summary>
    Private WithEvents NandDriver As New UP2013DLL.ClassDll
    Public Delegate Sub ReportFlashEventHandler(ByVal rep As String)
    Public Event ReportFlash As ReportFlashEventHandler
    Private mPar As ModuleDLL.gPartStructure
    Private mParCountArea(4) As Integer
    Private mAppIni As AppIniStructure
    ''' <summary>
    ''' Field initializers run before Opt sets mLanguage, and Lang compares Nothing with "Chinese"
    ''' as false, so this starts as the English "Oper".
    ''' </summary>
    Private mOperByUpMain As String = Lang("操作", "Oper")
    Private mOk As Boolean
    ''' <summary>
    ''' Friend so code in the rest of the class can read it directly; isCancel treats True as a user
    ''' cancel.
    ''' </summary>
    Friend mCancel As Boolean = False
    Private mBusy As Boolean = False
    Private mShowTouch As Boolean
    Private mLanguage As String
    Private mMassNum As Integer = 0
    Private mLBA(1, 19) As Byte
    Private mPBA(1, 19) As Byte
    Private mSR(23) As Byte
    Private mLUTF(7) As Boolean
    Private mPart() As Integer
    Private mPartLen As Integer = 6
    Private mPartCount As Integer = 1
    Private mDBT_Count As Integer
    Private mDBT_FF(0) As Integer
#End Region

#Region "Class : ClassPe"
    ''' <summary>
    ''' 独立烧录模式下，各个地址空间操作的单元空间，只有1个USER空间，1个以上完全独立
    ''' 当有1个以上空间时，第1个作为PART操作单元，其他空间作为1个总空间
    ''' </summary>
    Friend Property Dev() As ModuleDLL.gDeviceStructure
        Get
            Return mDev
        End Get
        Set(ByVal Value As ModuleDLL.gDeviceStructure)
            mDev = Value
            NandDriver.Dev = Value
            ' The count of SizeNand entries chooses the area labels: 1 gives USER and PART, 2
            ' gives CE0, CE1 and PART, and any other count gives four CE labels then PART; every
            ' table has nine entries.
            If Me.mDev.SizeNand.Length = 1 Then
                gAreaName = New String() {" USER", " PART", "", "", "", "", "", "", ""}
            ElseIf Me.mDev.SizeNand.Length = 2 Then
                gAreaName = New String() {" CE0", " CE1", " PART", "", "", "", "", "", ""}
            Else
                gAreaName = New String() {" CE0", " CE1", " CE2", " CE3", " PART", "", "", "", ""}
            End If
        End Set
    End Property
    Friend Property Opt() As ModuleDLL.gOptionStructure
        Get
            Return mOpt
        End Get
        Set(ByVal Value As ModuleDLL.gOptionStructure)
            mOpt = Value
            ' Stored before anything else so that every later Lang call in this object follows the
            ' chosen language.
            mLanguage = Me.mOpt.Language
            Report2.AppId = Me.mOpt.AppId         'ID从0开始，Mac地址，上位机位置，通道
            NandDriver.Opt = Value
            ' AppId must be assigned first because it indexes MdNc here, picking this site's
            ' disabled-socket mask.
            Report2.MdNc = Me.mOpt.MdNc(Report2.AppId)
            ' ReDim without Preserve discards earlier results; 16 slots are made, though Report
            ' and the loops below use only 0 to 7.
            ReDim Report2.Res(15)
            ReDim Report2.Tip(15)
            ' Each partition table becomes 5 areas by 1 entry, which discards any earlier
            ' partition data.
            ReDim mPar.ParAddrFile(4, 0)
            ReDim mPar.ParAddrCard(4, 0)
            ReDim mPar.ParAddrChip(4, 0)
            ReDim mPar.ParSize(4, 0)
            ReDim mPar.ParCheckSum(4, 0)
            ReDim mPar.DataSize(4)
            ReDim mPar.AreaCheckSum(4)
            ReDim mParCountArea(4)

            gcUser = GetOemUserName()
        End Set
    End Property

    Friend WriteOnly Property AppIni() As AppIniStructure
        Set(ByVal Value As AppIniStructure)
            mAppIni = Value
        End Set
    End Property

#End Region

#Region "Property"
    Public WriteOnly Property Oper() As String
        Set(ByVal value As String)
            Report2.OperByUpMain = value
            ' Maps the command name to the localized verb kept in mOperByUpMain; MassProgram and
            ' AutoProgram share "Program", CheckId shows "Read" in English, and any unknown name
            ' falls back to "Oper".
            Select Case Report2.OperByUpMain
                Case "MassProgram", "AutoProgram"
                    mOperByUpMain = Lang("烧录", "Program")
                Case "CheckId"
                    mOperByUpMain = Lang("检查", "Read")
                Case "ReadFlash"
                    mOperByUpMain = Lang("读取", "Read")
                Case "EraseFlash"
                    mOperByUpMain = Lang("擦除", "Erase")
                Case "BlankFlash"
                    mOperByUpMain = Lang("查空", "BlankCheck")
                Case "ProgramFlash"
                    mOperByUpMain = Lang("编程", "Program")
                Case "VerifyFlash"
                    mOperByUpMain = Lang("校验", "Verify")
                Case Else
                    mOperByUpMain = Lang("操作", "Oper")
            End Select
        End Set
    End Property
    Friend Property Ok() As Boolean
        Get
            Return mOk
        End Get
        Set(ByVal Value As Boolean)
            mOk = Value
        End Set
    End Property
    Friend Property Cancel() As Boolean
        Get
            Return mCancel
        End Get
        Set(ByVal Value As Boolean)
            ' The driver is told first so it can stop its own work, and mBusy is cleared whether
            ' the new value is True or False.
            NandDriver.Cancel = Value
            mCancel = Value
            mBusy = False

        End Set
    End Property
    Friend Property StartByAuto() As Integer
        Get
            Return Report2.StartByAuto
        End Get
        Set(ByVal Value As Integer)
            Report2.StartByAuto = Value
        End Set
    End Property
    Friend Property RetryByAuto() As Integer
        Get
            Return Report2.RetryByAuto
        End Get
        Set(ByVal Value As Integer)
            Report2.RetryByAuto = Value
        End Set
    End Property
    Friend Property RetryStartByAuto() As Integer
        Get
            ' Reads only RetryByAuto, while the setter writes the same value to both RetryByAuto
            ' and StartByAuto.
            Return Report2.RetryByAuto
        End Get
        Set(value As Integer)
            Report2.RetryByAuto = value
            Report2.StartByAuto = value
        End Set
    End Property
    Friend Property VerifyByAuto() As Integer
        Get
            Return Report2.VerifyByAuto
        End Get
        Set(ByVal Value As Integer)
            Report2.VerifyByAuto = Value
        End Set
    End Property
    Friend Property StopByAuto() As Boolean
        Get
            Return Report2.StopByAuto
        End Get
        Set(ByVal Value As Boolean)
            Report2.StopByAuto = Value
        End Set
    End Property
    Friend WriteOnly Property ShowTouch() As Boolean
        Set(ByVal Value As Boolean)
            mShowTouch = Value
        End Set
    End Property
    Friend WriteOnly Property ReConnect() As Boolean
        Set(ByVal Value As Boolean)
            ' Only True triggers the driver's rc call; setting False does nothing.
            If Value = True Then
                NandDriver.rc()
            End If
        End Set
    End Property
#End Region

#Region "Function: GetDeviceStruct() As Boolean "
    Friend Function GetDev() As Boolean
        GetDev = NandDriver.GetDev
        If GetDev = True Then
            ' Copies into the field directly, bypassing the Dev setter, so the area labels it
            ' chooses are not recomputed here.
            mDev = NandDriver.Dev
        End If
    End Function
    Friend Function GetOpt() As Boolean
        GetOpt = NandDriver.GetOpt
        If GetOpt = True Then
            mOpt = NandDriver.Opt
        End If
    End Function
    Friend Function GetDat() As Boolean
        GetDat = NandDriver.GetDat
    End Function
    Friend Function Lang(ByVal chi As String, ByVal eng As String) As String
        ' Any language value other than exactly "Chinese", including Nothing, selects the English
        ' text.
        If mLanguage = "Chinese" Then Return chi Else Return eng
    End Function
#End Region

#Region "Report"
    Private Sub ReportDll(ByVal rep As String) Handles NandDriver.ReportDll
        RaiseEvent ReportFlash(rep)
    End Sub
    Friend Sub Report()
        Dim rep, rt As String
        rt = ""
        rep = ""
        Dim i As Integer


        ' The message has the form
        ' AppId//Oper//r0++…++r7++ResAll//t0++…++t7//Info//Log//Color//Prog//ProgText//Times//Ts.
        ' For example, AppId 0, all results pass and Times 2.5 give
        ' "0//Oper//p++…++p++p//…//2.50//Ts", with the numeric result codes in place of p.
        For i = 0 To 6
            rep = rep & CInt(Report2.Res(i)) & "++"
            rt = rt & Report2.Tip(i) & "++"
        Next i
        rep = rep & CInt(Report2.Res(7))
        rt = rt & Report2.Tip(7)
        ' Progress is capped at 100 before formatting, so a caller that overshoots still shows a
        ' full bar.
        If Report2.Prog > 100 Then Report2.Prog = 100
        rep = CInt(Report2.AppId) & "//" & Report2.Oper & "//" & rep & "++" & CInt(Report2.ResAll) & "//" & rt & "//" & Report2.Info & "//" & Report2.Log & "//" & CInt(Report2.Color) & "//" & Report2.Prog & "//" & Report2.ProgText & "//" & Format(Report2.Times, "#0.00") & "//" & Report2.Ts
        RaiseEvent ReportFlash(rep)
        ' After sending, the colour returns to red and the free text is cleared, so the next
        ' message starts without leftover text.
        Report2.Color = ModuleDLL.gColor.red

        Report2.Info = ""
        Report2.Log = ""
        Report2.TipAll = ""
        Report2.ProgText = ""
        For i = 0 To 7
            ' Final states (pass, fail, blank, cancel) persist across messages; anything else,
            ' such as progress or disable, drops back to notReady.
            If Report2.Res(i) <> ModuleDLL.gRes.pass And Report2.Res(i) <> ModuleDLL.gRes.fail And Report2.Res(i) <> ModuleDLL.gRes.blank And Report2.Res(i) <> ModuleDLL.gRes.cancel Then
                Report2.Res(i) = ModuleDLL.gRes.notReady
            End If
            Report2.Tip(i) = ""
        Next i
    End Sub
    Friend Sub InitReport()    ' 每次 Command Dispatcher 完成后 调用此命令清空此结构
        ' The tick count stored here is overwritten by the Times = 0 below, so Times ends as 0.
        Report2.Times = My.Computer.Clock.TickCount()
        Report2.Oper = "StartProgram"
        Dim i As Integer
        For i = 0 To 7
            Report2.Res(i) = ModuleDLL.gRes.notReady
            Report2.Tip(i) = ""
        Next
        Report2.ResAll = ModuleDLL.gRes.notReady
        Report2.Info = ""
        Report2.Log = ""

        Report2.Prog = 1
        Report2.ProgText = ""
        Report2.Times = 0
        Report2.Ts = ""
    End Sub
    Friend Sub ResAllByMd(ByVal res As ModuleDLL.gRes)
        Dim i As Integer
        For i = 0 To 7
            ' MdNc takes precedence over Md. For example, with MdNc = 4 and Md = 7, socket 2
            ' becomes disable, sockets 0 and 1 get res, and sockets 3 to 7 keep their old values.
            If (Report2.MdNc And CInt(2 ^ i)) <> 0 Then
                Report2.Res(i) = ModuleDLL.gRes.disable
            ElseIf (Report2.Md And CInt(2 ^ i)) <> 0 Then
                Report2.Res(i) = res
            End If
        Next i
    End Sub
    Friend Sub ResAll(ByVal res As ModuleDLL.gRes)
        Dim i As Integer
        For i = 0 To 7
            ' Unlike ResAllByMd, this ignores Md and assigns res to every socket that MdNc does
            ' not disable.
            If (Report2.MdNc And CInt(2 ^ i)) <> 0 Then
                Report2.Res(i) = ModuleDLL.gRes.disable
            Else
                Report2.Res(i) = res
            End If

        Next i
    End Sub
    Friend Sub ReportStartMass(ByVal progtext As String, ByVal info As String)

        ' The start tick saved here is what the two-argument ReportSuccess subtracts to compute
        ' the elapsed time.
        Report2.Times = My.Computer.Clock.TickCount()
        Report2.Oper = "DisplayInfo"
        Report2.Prog = 0
        ' With an empty info, nothing is sent and Oper stays "DisplayInfo".
        If info <> "" Then
            Report2.ProgText = progtext
            Report2.Info = "    " & info
            Report2.Log = "    " & Lang("编程器主机", "Programmer ") & (Report2.AppId + 1).ToString & " " & info
            Report2.Color = ModuleDLL.gColor.red
            Dim i As Integer
            For i = 0 To 7
                ' Only sockets that are still notReady or have passed get the progress text;
                ' failed or disabled sockets keep their tips.
                If Report2.Res(i) = ModuleDLL.gRes.pass Or Report2.Res(i) = ModuleDLL.gRes.notReady Then
                    Report2.Tip(i) = progtext
                End If
            Next i
            Call Report()
            Report2.Oper = "Programming"
        End If
    End Sub
    Friend Sub ReportStart(ByVal progtext As String, ByVal info As String)

        Report2.Times = My.Computer.Clock.TickCount()
        Report2.Oper = "DisplayInfo"
        Report2.Prog = 0
        If info <> "" Then
            Report2.ProgText = progtext
            Report2.Info = "    " & info
            Report2.Color = ModuleDLL.gColor.red
            ' Differs from ReportStartMass in that it also resets the overall result to notReady
            ' and writes no Log line.
            Report2.ResAll = ModuleDLL.gRes.notReady
            Dim i As Integer
            For i = 0 To 7
                If Report2.Res(i) = ModuleDLL.gRes.pass Or Report2.Res(i) = ModuleDLL.gRes.notReady Then
                    Report2.Tip(i) = progtext
                End If
            Next i
            Call Report()
            Report2.Oper = "Programming"
        End If
    End Sub

    Private Sub ReportOnceStart(Optional ByVal info As String = "", Optional ByVal progText As String = "")

        Report2.Oper = "DisplayInfo"
        Report2.ResAll = ModuleDLL.gRes.progress
        Report2.Res(0) = ModuleDLL.gRes.progress
        Report2.Prog = 0
        ' With both texts, a red line with progress text is sent; with info only, a gray line with
        ' a deeper indent; with neither, the Info line is blanked. Socket 0 and the overall result
        ' are marked as in progress in every case.
        If progText <> "" And info <> "" Then
            Report2.ProgText = progText
            Report2.Info = "    " & info
            Report2.Color = ModuleDLL.gColor.red
        ElseIf info <> "" Then
            Report2.Info = "        " & info
            Report2.Color = ModuleDLL.gColor.gray
        Else
            Report2.Info = ""
        End If
        Call Report()
        Report2.Oper = "Programming"
    End Sub
    Private Sub ReportOnceEnd(Optional ByVal info As String = "")
        ' Marks the whole run as passed and the bar as full even when info is empty.
        Report2.ResAll = ModuleDLL.gRes.pass
        Report2.Prog = 100
        If info <> "" Then
            Report2.Info = "        " & info
            Report2.Color = ModuleDLL.gColor.gray
        End If
        Call Report()
        Report2.Oper = "Programming"
    End Sub
    Friend Sub ReportAlarmSdk(ByVal info As String)
    End Sub
    Public Sub ReportAlarm(ByVal info As String, Optional ByVal mass As Boolean = False)
        Report2.Oper = "DisplayInfo"
        Report2.Info = "        " & info
        If mass = True Then Report2.Log = "        " & info
        Report2.Color = ModuleDLL.gColor.gray
        Call Report()
        Report2.Oper = "Programming"
    End Sub
    Friend Sub ReportAlarm(ByVal d As Integer, ByVal info As String, Optional ByVal mass As Boolean = False)
        Report2.Oper = "DisplayInfo"
        ' The socket index is shown 1-based, so d = 0 appears as "#1: ".
        info = "#" & (d + 1).ToString & ": " & info
        Report2.Info = "        " & info
        If mass = True Then Report2.Log = "        " & Lang("编程器主机", "Programmer ") & (Report2.AppId + 1).ToString & " " & info
        Report2.Color = ModuleDLL.gColor.gray
        Call Report()
        Report2.Oper = "Programming"
    End Sub
    Friend Sub ReportWarn(ByVal info As String)
        Report2.Oper = "DisplayInfo"
        Report2.Info = "        " & info
        Report2.Color = ModuleDLL.gColor.green
        Call Report()
        Report2.Oper = "Programming"
    End Sub
    Friend Sub ReportRunning(ByVal d As Integer, ByVal info As String)
        ' Marks the socket as passed before reporting, so the Tip handling in the start helpers
        ' treats it as still active.
        Report2.Res(d) = ModuleDLL.gRes.pass
        info = Lang("适配器", "Socket") & "#" & (d + 1).ToString & ": " & info
        Report2.Info = "        " & info
        Report2.Log = "        " & Lang("编程器主机", "Programmer ") & (Report2.AppId + 1).ToString & " " & info
        Report2.Color = ModuleDLL.gColor.red
        Call Report()
        Report2.Oper = "Programming"
    End Sub
    Friend Sub ReportSuccess(ByVal progtext As String, ByVal info As String)

        Report2.Prog = 100
        If info <> "" Then
            Report2.ProgText = progtext
            ' Elapsed seconds are (now − Times) / 1000 with two decimals; for example, Times 10000
            ' with a tick count of 12500 gives "2.50s".
            info = info & Lang(", 耗时 ", ", Elapsed Time ") & Format((My.Computer.Clock.TickCount - Report2.Times) / 1000, "#0.00") & "s   (" & Now.ToString() & ")"
            Report2.Info = "        " & info
            Report2.Color = ModuleDLL.gColor.black
            Report2.ResAll = ModuleDLL.gRes.pass
            Dim i As Integer
            For i = 0 To 7
                If Report2.Res(i) = ModuleDLL.gRes.pass Then
                    Report2.Tip(i) = progtext
                End If
            Next i
            Call Report()
            Report2.Oper = "Programming"
        End If
    End Sub
    Friend Sub ReportSuccess(ByVal progtext As String, ByVal info As String, ByVal Times As Single)

        Report2.Prog = 100
        If info <> "" Then
            Report2.ProgText = progtext
            ' Here the caller passes the elapsed time in milliseconds instead of relying on the
            ' start tick in Report2.Times.
            Report2.Info = "        " & info & Lang(", 耗时 ", ", Elapsed Time ") & Format((Times) / 1000, "#0.00") & "s   (" & Now.ToString() & ")"
            Report2.Color = ModuleDLL.gColor.black
            Report2.ResAll = ModuleDLL.gRes.pass
            Dim i As Integer
            For i = 0 To 7
                If Report2.Res(i) = ModuleDLL.gRes.pass Then
                    Report2.Tip(i) = progtext
                End If
            Next i
            Call Report()
            Report2.Oper = "Programming"
        End If
    End Sub
    Friend Sub ReportError(ByVal progtext As String, ByVal info As String)
        Report2.ResAll = ModuleDLL.gRes.fail
        ' Marks every socket not disabled by MdNc as failed, together with the overall result.
        ResAll(ModuleDLL.gRes.fail)

        Report2.ProgText = progtext
        info = info & "   (" & Now.ToString() & ")"
        Report2.Info = "        " & info
        Report2.Log = "        " & Lang("编程器主机", "Programmer Site") & (Report2.AppId + 1).ToString & " " & info
        Report2.Color = ModuleDLL.gColor.green
        Call Report()
    End Sub
    Friend Sub ReportError(ByVal d As Integer, ByVal progtext As String, ByVal info As String)
        ' Only socket d is marked failed; the overall result and other sockets keep their values.
        Report2.Res(d) = ModuleDLL.gRes.fail
        Report2.ProgText = progtext
        info = Lang("适配器", "Socket") & "#" & (d + 1).ToString & ": " & info
        Report2.Info = "        " & info
        Report2.Log = "        " & Lang("编程器主机", "Programmer Site") & (Report2.AppId + 1).ToString & " " & info
        Report2.Color = ModuleDLL.gColor.green
        Call Report()
    End Sub
    Friend Function isCancel(ByVal res As ModuleDLL.gRes, Optional ByVal errcode As String = "ECM000") As Boolean

        ' A cancel result from the driver is treated as a communication error. Md is cleared so no
        ' socket is considered active, every tip reads "Comm Error", and the info names errcode
        ' and the current Oper.
        If res = ModuleDLL.gRes.cancel Then
            Report2.CommError = True
            Report2.Md = 0
            Dim i As Integer
            For i = 0 To 7
                Report2.Tip(i) = Lang("通信错误", "Comm Error")
            Next
            Report2.TipAll = Lang("通信错误", "Comm Error")
            Report2.ResAll = ModuleDLL.gRes.cancel
            Me.ResAll(ModuleDLL.gRes.cancel)
            Report2.ProgText = Report2.TipAll
            Report2.Info = Lang("数据通信错误(" + errcode + ")! 请重新启动设备...", "Comm Error(" + errcode + ")! Please reboot the programmer.") & " @" & Report2.Oper & " (" & Now.ToString() & ")"
            Report2.Log = "        " & Lang("编程器主机", "Programmer Site") & (Report2.AppId + 1).ToString & " " & Report2.Info
            Report2.Info = "        " & Report2.Info
            Report2.Color = ModuleDLL.gColor.green
            Call Report()
            ' Short pause after the error report before returning True to the caller.
            System.Threading.Thread.Sleep(50)
            Return True
        ElseIf mCancel = True Then
            If Report2.ResAll = ModuleDLL.gRes.progress Then
                Report2.ResAll = ModuleDLL.gRes.notReady
                Report()
            End If
            Report2.Md = 0
            Return True
        End If
        Return False
    End Function
#End Region

#Region "ReportSaveLog"
    Private Sub ReportSaveLog(ByVal info As String, Optional ByVal normal As Boolean = True, Optional ByVal mass As Boolean = False)

        If normal = True Then Report2.Info = info
        If mass = True Then Report2.Log = info
        ' Oper is left as "SaveLogNormalMass" afterwards rather than being set back to
        ' "Programming" as the other helpers do.
        Report2.Oper = "SaveLogNormalMass"
        Call Report()
    End Sub
#End Region

#Region "Function: CreateNewPar(ByVal area As Integer)"
    Private Sub CreateNewPar(ByVal area As Integer)
        Dim path As String
        ' For example, area 2 gives the file Buffer2.par in BufferPath; any existing file there is
        ' deleted and replaced.
        path = mOpt.BufferPath & "\Buffer" & area.ToString & ".par"
        If System.IO.File.Exists(path) Then
            System.IO.File.Delete(path)
        End If
        Dim line(0 To 0) As String
        ' The new file holds one line: manufacturer, device name, the marker NewPar and two zero
        ' fields.
        line(0) = mDev.Manu & "," & mDev.Device & ",NewPar,0,0"
        System.IO.File.WriteAllLines(path, line)
    End Sub
#End Region

End Class
