' Drives a USB programmer from one form. When the form is shown and on each USB attach, InitForApp
' loads device, option, ini and data settings through clsApp, shows them, and probes the
' programmer and its adapters through clsDll, logging colored lines into txtInfo. Each toolbar
' operation may first confirm through the FormSetting dialog when the Alarm box is checked, then
' reloads the app ini and passes an operation name to clsApp.FlashDoWork. Progress comes back as
' "//"-joined strings through ReportApp, which are handled on the UI thread. Option controls write
' into mOpt and push it to both clsApp and clsDll, but only while mBusy is False.
Imports System.IO
Imports System.Threading
Imports UP2013Module.ModuleDLL

Partial Class FormApp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its DeviceAttached and DeviceRemoved events drive AddUsb and RemoveUsb, and InitForApp takes
    ''' the USB address from element 0.
    ''' </summary>
    WithEvents mUsbDeviceList As New CyUSB.USBDeviceList(CyUSB.CyConst.DEVICES_CYUSB)
    'API
    Private clsDll As New UP2013DLL.ClassDll
    ''' <summary>
    ''' Raises ReportApp with progress strings and receives the Ok, Cancel and ShowTouch flags that
    ''' DisplayTouch relays back from the touch window.
    ''' </summary>
    WithEvents clsApp As New ClassApp
    ''' <summary>
    ''' A single dialog instance is reused by every operation button, which sets ShowType, Dev and
    ''' Opt before each ShowDialog and then reads Ok.
    ''' </summary>
    Private WithEvents frmSetting As New FormSetting
    ''' <summary>
    ''' Highest index read from the report's per-unit progress list: 7 by default and 3 when the
    ''' device's Md is 4.
    ''' </summary>
    Private cMdMax As Integer = 7
    ''' <summary>
    ''' Has one set bit for each index from 0 to cMdMax: &amp;HFF for eight units and &amp;HF for
    ''' four.
    ''' </summary>
    Private cMdVal As Integer = &HFF
    '*****************************************************************
    '-------来自Edit-------
    'Dev
    Private mDev As UP2013Module.ModuleDLL.gDeviceStructure
    'Opt
    Private mOpt As UP2013Module.ModuleDLL.gOptionStructure
    '应用ini
    Private mAppIni As ModuleApp.AppIniStructure
    ''' <summary>
    ''' Built by the Opt setter from the base path, the INI folder and the application name.
    ''' </summary>
    Private mAppIniFileName As String
    Private mProgOnce As Boolean = False
    ''' <summary>
    ''' Seconds shown by TimerProgOnce_Tick, which adds 0.1 on each tick.
    ''' </summary>
    Private mTime As Single
    '*****************************************************************
    Friend WriteOnly Property Dev() As UP2013Module.ModuleDLL.gDeviceStructure
        Set(ByVal RepValue As UP2013Module.ModuleDLL.gDeviceStructure)
            ' cMdMax is re-derived here, so setting Dev again re-sizes how many progress entries
            ' later reports are read with.
            mDev = RepValue
            If mDev.Md = 4 Then
                cMdMax = 3
                cMdVal = &HF
            Else
                cMdMax = 7
                cMdVal = &HFF
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stores the options and derives the ini file path, e.g. "&lt;base&gt;\INI\&lt;app
    ''' name&gt;.ini".
    ''' </summary>
    Friend WriteOnly Property Opt() As UP2013Module.ModuleDLL.gOptionStructure
        Set(ByVal RepValue As UP2013Module.ModuleDLL.gOptionStructure)
            mOpt = RepValue
            'UP2013 Application gVersion
            mAppIniFileName = UP2013Module.ModuleDLL.gcBasePath & "\INI\" & ModuleApp.gcAppName & ".ini"
        End Set
    End Property
#Region "事件处理过程"
    ''' <summary>
    ''' The raiser may be on a worker thread, so BeginInvoke posts ReportDoWork to the UI thread and
    ''' returns without waiting for the controls to update.
    ''' </summary>
    Friend Sub ReportApp(ByVal rep As String) Handles clsApp.ReportApp, frmSetting.ReportApp
        Me.BeginInvoke(New VoidDelegate(AddressOf ReportDoWork), rep)
    End Sub
    Private Sub ReportDoWork(ByVal rep As String)
        Dim Str() As String

        Dim AppId As Integer
        Dim Oper As String

        ' Holds cMdMax + 1 entries, one for each unit index 0..cMdMax.
        Dim Progress(cMdMax) As Integer
        Dim progressTexts() As String
        Dim sProgress As String
        Dim logText As String

        Dim ProColor As UP2013Module.ModuleDLL.gColor
        Dim prog As Integer
        Dim progText As String
        Dim touchText As String

        Dim time As Single

        ' The report is one string of fields joined by "//": 0 app id, 1 operation, 2 "++" list of
        ' per-unit progress, 3 "++" list of texts, 4 info line, 5 log line, 6 color code, 7 percent,
        ' 8 status text, 9 time, 10 touch data. A report with fewer than eleven fields fails here on
        ' the UI thread.
        Str = Split(rep, "//")
        AppId = CInt(Str(0))
        Oper = Str(1)
        Dim progressField As String = Str(2)
        Dim progressValues() As String = Split(progressField, "++")
        ' Pads or trims the split list to cMdMax + 1 entries, so "5++10" with cMdMax 7 keeps both
        ' values and adds six unset slots. An empty entry, such as a blank field 2, makes CInt
        ' throw.
        ReDim Preserve progressValues(cMdMax)
        For I As Int32 = 0 To cMdMax
            Progress(I) = CInt(progressValues(I))
        Next

        progressTexts = Split(Str(3), "++")
        sProgress = Str(4)
        logText = Str(5)
        ' A blank color field leaves ProColor at its zero default, which the Select below matches
        ' like any other value.
        If Str(6) <> "" Then ProColor = CInt(Str(6))
        ' Only a non-empty percent is clamped to 1..100, so "150" shows 100 and "0" shows 1. An
        ' empty field leaves prog at 0, which ProgressBarAll.Value accepts.
        If Str(7) <> "" Then
            prog = CInt(Str(7))
            If prog < 1 Then prog = 1
            If prog > 100 Then prog = 100
        End If
        progText = Str(8)
        If Str(9) <> "" Then time = CSng(Str(9))
        touchText = Str(10)

        ' Touch reports go to the touch window before the log and progress updates below run.
        If Oper = "CheckTouch" Or Oper = "ShowTouch" Then
            Call DisplayTouch(AppId, Oper, touchText)
        End If


        ' Field 4 is appended to the log only when non-empty. SkyBlue is drawn as plain blue, and
        ' any code not listed is drawn gray.
        If sProgress <> "" Then
            Select Case ProColor
                Case gColor.SkyBlue
                    Pro(sProgress, Color.Blue)
                Case gColor.Red
                    Pro(sProgress, Color.Red)
                Case gColor.green
                    Pro(sProgress, Color.Green)
                Case gColor.Yellow
                    Pro(sProgress, Color.Yellow)
                Case gColor.Black
                    Pro(sProgress, Color.Black)
                Case Else
                    Pro(sProgress, Color.Gray)
            End Select
        End If


        Dim sPerc As String
        ' The value &H80 in the first unit entry marks an operation with no known end. The bar
        ' then scrolls as a marquee and the label suffix becomes "S" instead of "%".
        If Progress(0) = &H80 Then
            sPerc = "S"
            ProgressBarAll.Style = ProgressBarStyle.Marquee

        Else
            sPerc = "%"
            ProgressBarAll.Style = ProgressBarStyle.Continuous
        End If
        ProgressBarAll.Value = prog
        ' Only 0 and 100 are shown as whole numbers. Other values go through "#0.0", so 57 shows
        ' "57.0%", or "57.0S" in marquee mode.
        If prog = 100 Or prog = 0 Then
            LabelProg.Text = CStr(prog) & sPerc
        Else
            LabelProg.Text = Format(prog, "#0.0") & sPerc
        End If

        ' A blank status text keeps whatever the label showed before.
        If progText <> "" Then
            LabelProgressText.Text = progText
        End If
        ' This runs after the status text, so when both are set the first "++" text wins.
        If progressTexts(0) <> "" Then
            LabelProgressText.Text = progressTexts(0)
        End If

    End Sub
    ''' <summary>
    ''' The label counts tenths per tick, so it tracks real seconds only when the timer interval is
    ''' 100 ms.
    ''' </summary>
    Private Sub TimerProgOnce_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerProgOnce.Tick
        mTime = mTime + 0.1
        LabelProg.Text = Format(mTime, "0.0") & "s"
    End Sub

    ''' <summary>
    ''' One touch window is reused across all touch reports, so its Ok and Cancel flags carry over
    ''' between calls.
    ''' </summary>
    Private frmTouch As New UP2013TOUCH.FormTouch
    ''' <summary>
    ''' For "ShowTouch", it opens the window modeless and topmost with the current Dev and Opt and
    ''' tells clsApp the window is up. For "CheckTouch", it passes the touch data to the window and
    ''' relays the window's Ok or Cancel to clsApp. Every path returns True.
    ''' </summary>
    Private Function DisplayTouch(ByVal appid As Integer, ByVal Oper As String, ByVal ts As String) As Boolean


        ' Clearing Cancel first means only a cancel raised during this call is relayed.
        frmTouch.Cancel = False


        If Oper = "ShowTouch" Then
            frmTouch.Dev = mDev
            frmTouch.Opt = mOpt
            frmTouch.Show()
            frmTouch.TopMost = True
            frmTouch.Refresh()
            clsApp.ShowTouch = True

            Return True
        Else
            frmTouch.Display(ts)
            ' Ok is tested before Cancel, so when both are set only Ok reaches clsApp.
            If frmTouch.Ok Then
                clsApp.ShowTouch = False
                clsApp.Ok = True
                Return True

            ElseIf frmTouch.Cancel Then
                frmTouch.Cancel = False
                clsApp.Cancel = True
                Return True
            End If

            Return True
        End If

    End Function

    ''' <summary>
    ''' Same append as the colored overload but always black, and without DoEvents.
    ''' </summary>
    Private Sub Pro(ByVal ProText As String)

        Dim sLen0 As Integer
        Dim sLen As Integer

        sLen0 = txtInfo.Text.Length

        sLen = ProText.Length
        If sLen = 0 Then Exit Sub
        ' Selecting from the end makes the assignment of SelectedText insert there, and the
        ' SelectionColor set first applies to the inserted text.
        txtInfo.Select(sLen0 + 1, sLen)
        txtInfo.SelectionColor = Color.Black
        txtInfo.SelectedText = ProText & vbCrLf
        txtInfo.SelectionStart = txtInfo.TextLength
        txtInfo.Focus()

    End Sub
    ''' <summary>
    ''' Appends one line in the given color, moves the caret to the end and focuses the box. Empty
    ''' text writes nothing, not even a blank line.
    ''' </summary>
    Private Sub Pro(ByVal ProText As String, ByVal ProColor As Color)
        Dim sLen0 As Integer
        Dim sLen As Integer

        sLen0 = txtInfo.Text.Length

        sLen = ProText.Length
        If sLen = 0 Then Exit Sub
        txtInfo.Select(sLen0 + 1, sLen)
        txtInfo.SelectionColor = ProColor
        txtInfo.SelectedText = ProText & vbCrLf
        txtInfo.SelectionStart = txtInfo.TextLength
        txtInfo.Focus()

        ' Lets the box repaint during long synchronous runs such as InitForApp. Pending messages
        ' also run here, including queued ReportDoWork calls, which can append their own lines in
        ' between.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Rebuilds the device summary and sets every option control from mOpt. Outside the mBusy
    ''' window, each of these control assignments fires its change handler, which pushes mOpt to
    ''' clsApp and clsDll again.
    ''' </summary>
    Private Sub DisplayDevice()

        Dim deviceText As String
        deviceText = ""
        deviceText = deviceText & "类型:" & mDev.types & vbCrLf
        deviceText = deviceText & "厂商:" & mDev.Manu & vbCrLf
        ' Only the first space-separated word of the device name is shown.
        deviceText = deviceText & "型号:" & Split(mDev.Device, " ")(0) & vbCrLf
        deviceText = deviceText & "封装:" & mDev.Package & vbCrLf
        deviceText = deviceText & "座头:" & mDev.Adapter & vbCrLf
        ' Integer division twice gives whole MB, e.g. 8,589,934,592 bytes shows "8192MB".
        deviceText = deviceText & "容量:" & CStr(mDev.SizeAll \ 1024 \ 1024) & "MB" & vbCrLf

        deviceText = deviceText & vbCrLf
        ' Shows the last-write time of the two data files that FileSystemWatcher1 watches for
        ' changes.
        deviceText = deviceText & "G0:" & File.GetLastWriteTime(UP2013Module.ModuleDLL.gcBasePath & "\DAT\G0.DAT") & vbCrLf
        deviceText = deviceText & "L0:" & File.GetLastWriteTime(UP2013Module.ModuleDLL.gcBasePath & "\DAT\L0.DAT") & vbCrLf
        txtDevice.Text = deviceText

        CheckBoxTouch.Checked = mOpt.CheckTouch
        CheckBoxShort.Checked = mOpt.CheckShort
        CheckBoxAlarm.Checked = mOpt.Alarm
        CheckBoxBeep.Checked = mOpt.Beep

        ' Options hold millivolts and the boxes show volts, e.g. 3300 shows 3.3. A value outside a
        ' box's Minimum..Maximum range throws.
        nudVcc.Value = mOpt.Vcc / 1000
        nudVccq.Value = mOpt.VccQ / 1000
        nudVccio.Value = mOpt.VccIO / 1000
        nudVpp.Value = mOpt.Vpp / 1000
        nudVCCE.Value = mOpt.Vcce / 1000
        nudVCCQE.Value = mOpt.Vccqe / 1000
        nudMA.Value = mOpt.MaxMa
        nudPulseNand.Value = mOpt.PulseNand
        CheckBoxEnVcc.Checked = mOpt.VccCheckEn
        CheckBoxEnMa.Checked = mOpt.MaxMaEn

    End Sub


    ''' <summary>
    ''' Only logs and relabels. mDev and mOpt keep their last values until the next attach runs
    ''' InitForApp.
    ''' </summary>
    Private Sub RemoveUsb() Handles mUsbDeviceList.DeviceRemoved
        Pro("断开编程器", Color.Red)

        LabelUp.Text = "Demo"

    End Sub

    Private Sub AddUsb() Handles mUsbDeviceList.DeviceAttached
        InitForApp()
    End Sub

    ''' <summary>
    ''' Reloads everything from clsApp and then probes the hardware. Because of On Error Resume
    ''' Next, a failing step is skipped and the next one still runs, so the form can end up partly
    ''' initialized.
    ''' </summary>
    Private Sub InitForApp()
        On Error Resume Next
        Pro("正在连接编程器……", Color.Blue)
        clsApp.GetDev(True)
        mDev = clsApp.Dev
        clsApp.GetOpt(True)
        mOpt = clsApp.Opt

        clsApp.GetAppIni(True)
        clsApp.GetDat(True)
        Call DisplayDevice()


        ' Pointed at the DAT folder each time, so later edits there trigger
        ' FileSystemWatcher1_Changed.
        FileSystemWatcher1.Path = UP2013Module.ModuleDLL.gcBasePath & "\DAT"

        clsDll.GetDat()

        ' The same button analyzes a master chip for EMMC devices and tests the chip for any other
        ' type. tsbScanMaster_Click branches on the same check.
        If UCase(mDev.types) <> "EMMC" Then
            tsbScanMaster.Visible = True
            tsbScanMaster.Text = "测试芯片"
        Else
            tsbScanMaster.Visible = True
            tsbScanMaster.Text = "分析母片"

        End If

        ' Only the first attached device is used; with none attached, the probe is skipped and
        ' "not found" is logged.
        If mUsbDeviceList.Count > 0 Then
            ' mOpt1 starts from clsApp's options with the device's USB address. It is handed to
            ' clsDll and, after a successful probe, back to clsApp, while mOpt receives only the
            ' address and AppId 0.
            Dim mOpt1 As UP2013Module.ModuleDLL.gOptionStructure = clsApp.Opt
            mOpt1.UsbAddress = mUsbDeviceList(0).USBAddress
            mOpt.UsbAddress = mOpt1.UsbAddress
            mOpt.AppId = 0

            clsDll.Dev = mDev
            clsDll.Opt = mOpt1
            clsDll.dg(0)
            Dim mVersion As String = ""
            Dim mOem As String = ""
            Dim mUser As String = ""
            Dim mSN As String = ""
            Dim mCheckSum As String = ""
            Dim mDtm As DateTime
            Dim Length As Integer
            Dim RomCheckLen As Integer

            ' On Success, the programmer's version, checksum, date and lengths are logged. Any
            ' other result logs the programmer as not found and leaves clsApp.Opt unchanged.
            If clsDll.rmi(mVersion, mCheckSum, mDtm, Length, RomCheckLen) = gRes.Success Then
                ' Pads the version with one space per pass up to 16 characters, e.g. a
                ' 10-character version gains 6 spaces; a version of 16 or more characters is left
                ' unchanged.
                For I As Int32 = mVersion.Length To 15
                    mVersion = mVersion & " "
                Next
                Pro("找到编程器:  " & mVersion & "  版本：" & mOem & "  OEM：" & mUser & "  用户：" & mSN & "  SN：" & mCheckSum & "  SUM：" & CStr(Length), Color.Black)

                Dim mVersion1(2) As String
                Dim mOem1(2) As String
                Dim mUser1(2) As String
                Dim mSN1(2) As String
                Dim mSum1(2) As String
                Dim checksum1(2) As String
                Dim mDtm1(2) As DateTime
                Dim length1(2) As Int32
                Dim RomCheckLen1(2) As Int32

                clsDll.dt(0)

                ' Slots 0 and 1 report adapters 1 and 2, and slot 2 reports the master socket. An
                ' empty version in a slot is logged in blue as not found.
                clsDll.rai(mVersion1, checksum1, mDtm1, length1, RomCheckLen1)

                If mVersion1(0) <> "" Then
                    For I As Int32 = mVersion1(0).Length To 15
                        mVersion1(0) = mVersion1(0) & " "
                    Next
                    Pro("找到适配器1：" & mVersion1(0) & "  版本：" & mOem1(0) & "  OEM：" & mUser1(0) & "  用户：" & mSN1(0) & "  SN：" & checksum1(0) & "  SUM：" & CStr(length1(0)), Color.Black)
                Else
                    Pro("    找不到适配器1", Color.Blue)
                End If

                If mVersion1(1) <> "" Then
                    For I As Int32 = mVersion1(1).Length To 15
                        mVersion1(1) = mVersion1(1) & " "
                    Next
                    Pro("找到适配器2：" & mVersion1(1) & "  版本：" & mOem1(1) & "  OEM：" & mUser1(1) & "  用户：" & mSN1(1) & "  SN：" & checksum1(1) & "  SUM：" & CStr(length1(1)), Color.Black)
                Else
                    Pro("    找不到适配器2", Color.Blue)
                End If

                If mVersion1(2) <> "" Then
                    For I As Int32 = mVersion1(2).Length To 15
                        mVersion1(2) = mVersion1(2) & " "
                    Next
                    Pro("找到母片座： " & mVersion1(2) & "  版本：" & mOem1(2) & "  OEM：" & mUser1(2) & "  用户：" & mSN1(2) & "  SN：" & checksum1(2) & "  SUM：" & CStr(length1(2)), Color.Black)
                Else
                    Pro("    找不到母片座", Color.Blue)
                End If


                ' clsApp receives the USB address only once the programmer has answered.
                clsApp.Opt = mOpt1

                Pro("准备就绪", Color.Black)
            Else
                Pro("    未找到编程器", Color.Blue)
            End If
        Else
            Pro("    未找到编程器", Color.Blue)
        End If

    End Sub

    Private Sub FormApp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Holds off the option handlers until FormApp_Shown has finished loading values into the
        ' controls.
        mBusy = True
        Me.Icon = My.Resources.App
        Me.Text = gcAppName

    End Sub

    ''' <summary>
    ''' While True, the option controls' change handlers ignore changes, so values set by
    ''' DisplayDevice during startup are not written back.
    ''' </summary>
    Private mBusy As Boolean = True
    Private Sub FormApp_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Lets the form paint before InitForApp blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()
        Call InitForApp()
        mBusy = False
    End Sub
    ''' <summary>
    ''' 取消
    ''' </summary>
    Private Sub tsbNormalCancelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNormalCancelAll.Click
        ' Only raises a flag on clsApp; the running operation stops only when clsApp reads it.
        clsApp.Cancel = True

    End Sub

    ''' <summary>
    ''' Each operation button follows the same order: set AppId to 0, optionally confirm through
    ''' frmSetting with the type name, stop if not confirmed, log, reload the app ini, and then
    ''' start the named operation.
    ''' </summary>
    Private Sub tsbNormalCheckFlashId_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNormalCheckFlashId.Click
        Dim Ok As Boolean = True
        mOpt.AppId = 0

        If CheckBoxAlarm.Checked = True Then
            frmSetting.ShowType = "CheckId"
            frmSetting.Dev = clsApp.Dev
            frmSetting.Opt = clsApp.Opt
            frmSetting.ShowDialog()
            Ok = frmSetting.Ok
        End If
        If Ok = False Then Exit Sub
        Pro("检查器件……", Color.Blue)
        ' The app ini is reloaded just before each run so that edits made since the last load are
        ' used.
        clsApp.GetAppIni(True)
        clsApp.FlashDoWork("CheckId")
    End Sub


    ''' <summary>
    ''' Same pattern as CheckId, with the setting dialog put in master mode for this showing.
    ''' </summary>
    Private Sub tsbNormalAutoProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNormalAutoProgram.Click
        Dim Ok As Boolean = True
        mOpt.AppId = 0


        ' Master holds for this showing only: the dialog sets it back when it closes.
        frmSetting.Master = True
        If CheckBoxAlarm.Checked = True Then
            frmSetting.ShowType = "AutoProgram"
            frmSetting.Dev = clsApp.Dev
            frmSetting.Opt = clsApp.Opt
            frmSetting.ShowDialog()
            Ok = frmSetting.Ok
        End If
        If Ok = False Then Exit Sub
        Pro("烧录……", Color.Blue)
        clsApp.GetAppIni(True)
        clsApp.FlashDoWork("AutoProgram")


    End Sub

    ''' <summary>
    ''' Same confirm, reload and run pattern with the "ReadFlash" operation.
    ''' </summary>
    Private Sub tsbNormalReadFlashAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNormalReadFlashAll.Click
        Dim Ok As Boolean = True
        mOpt.AppId = 0

        If CheckBoxAlarm.Checked = True Then
            frmSetting.ShowType = "ReadFlash"
            frmSetting.Dev = clsApp.Dev
            frmSetting.Opt = clsApp.Opt
            frmSetting.ShowDialog()
            Ok = frmSetting.Ok
        End If
        If Ok = False Then Exit Sub
        Pro("读取……", Color.Blue)
        clsApp.GetAppIni(True)
        clsApp.FlashDoWork("ReadFlash")


    End Sub

    ''' <summary>
    ''' Same pattern with "BlankFlash".
    ''' </summary>
    Private Sub tsbNormalBlankFlashAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNormalBlankFlashAll.Click
        Dim Ok As Boolean = True
        mOpt.AppId = 0

        If CheckBoxAlarm.Checked = True Then
            frmSetting.ShowType = "BlankFlash"
            frmSetting.Dev = clsApp.Dev
            frmSetting.Opt = clsApp.Opt
            frmSetting.ShowDialog()
            Ok = frmSetting.Ok
        End If
        If Ok = False Then Exit Sub
        Pro("查空……", Color.Blue)
        clsApp.GetAppIni(True)
        clsApp.FlashDoWork("BlankFlash")

    End Sub


    ''' <summary>
    ''' Same pattern with "EraseFlash".
    ''' </summary>
    Private Sub tsbNormalEraseFlashAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNormalEraseFlashAll.Click
        Dim Ok As Boolean = True
        mOpt.AppId = 0

        If CheckBoxAlarm.Checked = True Then
            frmSetting.ShowType = "EraseFlash"
            frmSetting.Dev = clsApp.Dev
            frmSetting.Opt = clsApp.Opt
            frmSetting.ShowDialog()
            Ok = frmSetting.Ok
        End If
        If Ok = False Then Exit Sub
        Pro("擦除……", Color.Blue)
        clsApp.GetAppIni(True)
        clsApp.FlashDoWork("EraseFlash")
    End Sub

    Private Sub tsbNormalProgramFlashAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNormalProgramFlashAll.Click
        Dim Ok As Boolean = True
        mOpt.AppId = 0

        ' Master mode is set for this showing, as for AutoProgram.
        frmSetting.Master = True
        If CheckBoxAlarm.Checked = True Then
            frmSetting.ShowType = "ProgramFlash"
            frmSetting.Dev = clsApp.Dev
            frmSetting.Opt = clsApp.Opt
            frmSetting.ShowDialog()
            Ok = frmSetting.Ok
        End If
        If Ok = False Then Exit Sub
        Pro("编程……", Color.Blue)
        clsApp.GetAppIni(True)
        clsApp.FlashDoWork("ProgramFlash")
    End Sub

    ''' <summary>
    ''' Same pattern with "VerifyFlash".
    ''' </summary>
    Private Sub tsbNormalVerifyFlashAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbNormalVerifyFlashAll.Click
        Dim Ok As Boolean = True
        mOpt.AppId = 0

        If CheckBoxAlarm.Checked = True Then
            frmSetting.ShowType = "VerifyFlash"
            frmSetting.Dev = clsApp.Dev
            frmSetting.Opt = clsApp.Opt
            frmSetting.ShowDialog()
            Ok = frmSetting.Ok
        End If
        If Ok = False Then Exit Sub
        Pro("校验……", Color.Blue)
        clsApp.GetAppIni(True)
        clsApp.FlashDoWork("VerifyFlash")

    End Sub

    ''' <summary>
    ''' Unlike the operation buttons, the setting dialog opens whether or not Alarm is checked, and
    ''' the work starts only when the user confirms with Ok.
    ''' </summary>
    Private Sub tsbCommonSettingApp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCommonSettingApp.Click
        mOpt.AppId = 0
        frmSetting.Master = True

        frmSetting.ShowType = "Setting"
        frmSetting.Dev = clsApp.Dev
        frmSetting.Opt = clsApp.Opt
        frmSetting.ShowDialog()

        If frmSetting.Ok = True Then
            Pro("设置算法……", Color.Blue)
            clsApp.GetAppIni(True)
            clsApp.FlashDoWork("ShowAppSetting")
        End If
    End Sub
    Private Sub FileSystemWatcher1_Changed(ByVal sender As System.Object, ByVal e As System.IO.FileSystemEventArgs) Handles FileSystemWatcher1.Changed
        ' Waits briefly so the writer can finish the file before it is reread. One save can raise
        ' Changed more than once, which repeats the reload and the log line.
        Thread.Sleep(100)
        clsApp.GetDat(True)
        Call DisplayDevice()

        ' The same message is logged whichever file in the folder changed.
        Pro("自动更新了L0.DAT, G0.DAT", Color.Black)
    End Sub

    ''' <summary>
    ''' Each option handler copies the control's value into mOpt, gives mOpt to clsApp and clsDll,
    ''' and then calls SetOpt.
    ''' </summary>
    Private Sub CheckBoxTouch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxTouch.CheckedChanged
        If Not mBusy Then
            mOpt.CheckTouch = DirectCast(sender, CheckBox).Checked
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub


    Private Sub CheckBoxShort_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxShort.CheckedChanged
        If Not mBusy Then
            mOpt.CheckShort = DirectCast(sender, CheckBox).Checked
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub CheckBoxAlarm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxAlarm.CheckedChanged
        If Not mBusy Then
            mOpt.Alarm = DirectCast(sender, CheckBox).Checked
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub CheckBoxBeep_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxBeep.CheckedChanged
        If Not mBusy Then
            mOpt.Beep = DirectCast(sender, CheckBox).Checked
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub nudVcc_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudVcc.ValueChanged
        If Not mBusy Then
            ' Volts in the box become integer millivolts, e.g. 3.3 becomes 3300.
            mOpt.Vcc = CInt(nudVcc.Value * 1000)
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub nudVccq_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudVccq.ValueChanged
        If Not mBusy Then
            mOpt.VccQ = CInt(nudVccq.Value * 1000)
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub nudVccio_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudVccio.ValueChanged
        If Not mBusy Then
            mOpt.VccIO = CInt(nudVccio.Value * 1000)
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub nudVpp_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudVpp.ValueChanged
        If Not mBusy Then
            mOpt.Vpp = CInt(nudVpp.Value * 1000)
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub nudVCCE_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudVCCE.ValueChanged
        If Not mBusy Then
            mOpt.Vcce = CInt(nudVCCE.Value * 1000)
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub nudVCCQE_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudVCCQE.ValueChanged
        If Not mBusy Then
            mOpt.Vccqe = CInt(nudVCCQE.Value * 1000)
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub nudMA_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudMA.ValueChanged
        If Not mBusy Then
            mOpt.MaxMa = CInt(nudMA.Value)
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    ''' <summary>
    ''' One box switches three checks together: Vcc, VccQ and Vpp.
    ''' </summary>
    Private Sub CheckBoxEnVcc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxEnVcc.CheckedChanged
        If Not mBusy Then
            mOpt.VccCheckEn = CheckBoxEnVcc.Checked
            mOpt.VccqCheckEn = CheckBoxEnVcc.Checked
            mOpt.VppCheckEn = CheckBoxEnVcc.Checked
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub CheckBoxEnMa_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxEnMa.CheckedChanged
        If Not mBusy Then
            mOpt.MaxMaEn = CheckBoxEnMa.Checked

            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    Private Sub nudPulseNand_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudPulseNand.ValueChanged
        If Not mBusy Then
            mOpt.PulseNand = CInt(nudPulseNand.Value)
            clsApp.Opt = mOpt
            clsDll.Opt = mOpt
            clsDll.SetOpt()
        End If
    End Sub

    ''' <summary>
    ''' A single editor instance is reused, so BufferChanged reflects its last ShowDialog.
    ''' </summary>
    Private frmEdit As New UP2013EDIT.FormEdit

    Private Sub tsbCommonEditBuffer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCommonEditBuffer.Click
        frmEdit.Dev = Me.clsApp.Dev
        frmEdit.Opt = Me.clsApp.Opt
        frmEdit.ShowDialog()

        ' The app ini is reloaded after editing, as before each operation.
        clsApp.GetAppIni(True)

        Dim BufferChanged() As Boolean = New Boolean(8) {}
        ' Only the first nine flags (buffers 0..8) are checked. Array.Copy throws if the editor's
        ' array is shorter than nine.
        Array.Copy(frmEdit.BufferChanged, BufferChanged, 9)

        Dim SaveChanged As Boolean = False
        For I As Integer = 0 To UBound(BufferChanged)
            If BufferChanged(I) = True Then
                SaveChanged = True
                Exit For
            End If
        Next
        If SaveChanged = True Then
            Call Pro("缓冲区已被编辑", Color.Red)
            Dim bufferPath As String
            ' An empty BufferPath falls back to the BUF folder under the base path.
            If mOpt.BufferPath <> "" Then
                bufferPath = mOpt.BufferPath
            Else
                bufferPath = UP2013Module.ModuleDLL.gcBasePath & "\BUF"
            End If
            Dim TempFile As String = bufferPath & "\Buffer.par"
            If File.Exists(TempFile) = True Then
                File.Delete(TempFile)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overwrites buffer 0 with a fixed source file and then regenerates its Buffer0.par
    ''' description.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Dim FileName As String = "E:\随机数据.bin"
        File.Copy(FileName, UP2013Module.ModuleDLL.gcBasePath & "\BUF\Buffer0.buf", True)
        Call CreateFullPar()
        Call Pro("已经用 """ & FileName & """ 覆盖缓冲区0", Color.Blue)
    End Sub
    ''' <summary>
    ''' Writes a header line and then rewrites the file with the header plus one line per block of
    ''' at most 8 MiB of the source file. For example, a 20 MiB source gives blocks at 0, 800000 and
    ''' 1000000 hex, and the last block is 400000 hex long.
    ''' </summary>
    Private Sub CreateFullPar()
        Dim TempFile As String
        Dim res As String() = New String(0) {}
        TempFile = mOpt.BufferPath & "\Buffer" & 0.ToString & ".par"
        If File.Exists(TempFile) = True Then
            File.Delete(TempFile)
        End If
        res(0) = mDev.Manu & "," & mDev.Device & "," & "FullPar" & "," & "0" & "," & "0"
        File.WriteAllLines(TempFile, res)

        Dim PageAd As Long = 0
        Dim PackSize As Long = My.Computer.FileSystem.GetFileInfo("E:\随机数据.bin").Length
        Dim BlockSize As Long = 8 * 1024 * 1024
        ' A source smaller than 8 MiB becomes a single block. An empty source makes BlockSize 0,
        ' and the integer division below throws.
        If PackSize < BlockSize Then BlockSize = PackSize

        ReDim res(CInt(PackSize \ BlockSize) + 1)
        Dim ii As Integer = 0
        res(0) = mDev.Manu & "," & mDev.Device & "," & "FullPar" & "," & "0" & "," & "0"

        For PageAd = 0 To PackSize - 1 Step BlockSize
            ' Trims the last block so that offset plus length ends exactly at the file size.
            If BlockSize + PageAd > PackSize Then BlockSize = PackSize - PageAd
            ' Each line lists the hex offset three times, then the hex length, then 0.
            res(ii + 1) = Hex(PageAd) & "," & Hex(PageAd) & "," & Hex(PageAd) & "," & Hex(BlockSize) & "," & "0"
            ii = ii + 1
        Next

        TempFile = mOpt.BufferPath & "\Buffer0.par"
        File.WriteAllLines(TempFile, res)
    End Sub
    ''' <summary>
    ''' EMMC devices confirm with the "ScanMaster" dialog type and run "ScanMaster". Other types
    ''' confirm with "CheckId" and run "TestFlash".
    ''' </summary>
    Private Sub tsbScanMaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbScanMaster.Click
        Dim Ok As Boolean = True
        mOpt.AppId = 0

        frmSetting.Master = True
        If CheckBoxAlarm.Checked = True Then
            If UCase(mDev.types) = "EMMC" Then
                frmSetting.ShowType = "ScanMaster"
            Else
                frmSetting.ShowType = "CheckId"
            End If
            frmSetting.Dev = clsApp.Dev
            frmSetting.Opt = clsApp.Opt
            frmSetting.ShowDialog()
            Ok = frmSetting.Ok
        End If
        If Ok = False Then Exit Sub

        clsApp.GetAppIni(True)
        If UCase(mDev.types) = "EMMC" Then
            Pro("正在分析母片……", Color.Blue)
            clsApp.FlashDoWork("ScanMaster")
        Else
            Pro("正在测试芯片……", Color.Blue)
            clsApp.FlashDoWork("TestFlash")
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Its signature matches ReportDoWork, so BeginInvoke can pass the report string as the single
    ''' argument.
    ''' </summary>
    Private Delegate Sub VoidDelegate(ByVal rep As String)

End Class
