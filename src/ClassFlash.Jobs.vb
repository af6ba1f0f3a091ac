' Drives the socket-level jobs of a multi-socket NAND programmer: waiting for devices to be seated
' or removed, single read and blank operations, one automatic program pass, and the repeating
' mass-production loop. Each job picks its sockets as a bitmask in Report2.Md (bit i is socket i)
' and records the starting set in Report2.MdStart. It then chains driver steps, where each step
' runs only while the running Boolean result is still True. Report() and the Report* helpers push
' state to the user interface, and StopProgram closes every job that gets past setup. mCancel, mOk
' and the Report2 auto-machine flags are polled here and set elsewhere, so the wait loops end only
' when another thread changes them.
Imports Flash848Pro.FlashLib
Imports UP2013DLL.ClassDll
Imports System.Threading
Imports ModuleApp.AppIniStructure
Imports UP2013Module

Partial Class ClassFlash
    ''' <summary>
    ''' Waits until the sockets in Report2.Md (plus the master card as bit &amp;H100 when
    ''' checkTouchMaster is set) report contact, then returns True; touchok hands the last contact
    ''' mask back to the caller. There are three paths: a quick check outside mass mode, a handshake
    ''' with the auto machine, and a polling loop with LED feedback. Any driver error or cancel
    ''' clears Report2.Md and returns False.
    ''' </summary>
    Private Shadows Function CheckTouch(ByRef touchok As Integer, Optional ByVal checkTouchMaster As Boolean = False) As Boolean
        Dim touchocv As Integer
        Dim mdAuto As Integer
        Dim res As gRes
        Dim ts As String
        Dim msg As String = CalcAdNo(Report2.Md, False)
        Dim mdCheck As Integer
        Dim touchPrev As Integer
        Dim t0, t1 As Integer
        If checkTouchMaster Then
            ' The message names the master card too by adding bit &H100 to the socket mask.
            msg = CalcAdNo(Report2.Md + &H100, False)
        End If
        ReportStart(Lang("检查接触", "Check Touch"), Lang("检查接触, 正在等待器件放入", "Checking device be put in socket ") & msg & " …")
        Report2.Oper = "CheckTouch"
        t0 = My.Computer.Clock.TickCount
        t1 = t0
        ts = ""
        ' mdCheck is the exact set of bits that must all read as touched; for example, Md=&H0F
        ' with the master card gives &H10F.
        mdCheck = Report2.Md
        If checkTouchMaster Then mdCheck = mdCheck Or &H100
        Try
            ' Outside mass mode the driver is polled with no sleep. The check succeeds only if
            ' every required bit stays set from the start until more than 500 ms have passed; t1
            ' equals t0 here, so time is counted from entry. If any bit is missing, the code
            ' leaves this loop and uses the polling loop below instead.
            If Not Report2.MassMode Then
                While 1
                    res = NandDriver.CheckTouch(ts, touchok, touchocv)
                    If isCancel(res, "ECM005") Then
                        Return False
                    ElseIf res <> gRes.Ok Then
                        Report2.Md = 0
                        ReportError(Lang("检查错误", "Check Error"), Lang("检查器件接触错误", "Check device error") & "(ETT001)")
                        Return False
                    ElseIf (touchok And mdCheck) <> mdCheck Then
                        Report2.Oper = "ShowTouch"
                        Report2.TipAll = Lang("检查接触", "Check Touch")
                        Report2.ProgText = Report2.TipAll
                        Report()
                        Exit While
                    ElseIf My.Computer.Clock.TickCount - t1 > 500 Then
                        ' Sockets without contact drop out of Md, so later steps skip them.
                        Report2.Md = touchok And Report2.Md
                        ResAllByMd(gRes.TouchOk)
                        ReportSuccess(Lang("检查接触", "Check Touch"), Lang("检查完成, 器件接触良好 ", "Checked all device be put In sockets ") & msg)
                        ResAll(gRes.TouchOk)
                        Return True
                    End If
                End While
            End If
            Report2.Oper = "CheckTouch"
            touchocv = 0
            ' In auto-machine mass mode the machine, not socket contact, decides when to start:
            ' this waits in 300 ms steps until any of the start, retry or verify requests arrives,
            ' or until a cancel, which also clears all pending requests.
            If mOpt.StartByAuto And Report2.MassMode Then
                While 1
                    If Report2.StartByAuto > 0 Or Report2.RetryByAuto > 0 Or Report2.VerifyByAuto > 0 Then
                        ReportAlarm(Lang("自动机通知启动烧录", "AUTO Start Mass-program") & "(" & Hex(Report2.StartByAuto) & "/" & Hex(Report2.RetryByAuto) & "/" & Hex(Report2.VerifyByAuto) & ")...", False)
                        Exit While
                    ElseIf mCancel Then
                        Report2.StartByAuto = 0
                        Report2.RetryByAuto = 0
                        Report2.VerifyByAuto = 0
                        Report2.StopByAuto = False
                        Return False
                    Else
                        Thread.Sleep(300)
                    End If
                End While
                ' A single contact read after the machine's request; there is no waiting for
                ' stability in this path.
                res = NandDriver.CheckTouch(ts, touchok, touchocv)
                If isCancel(res, "ECM006") Then
                    If Not mCancel Then
                        Report2.Md = 0
                        ReportError(Lang("检查错误", "Check Error"), Lang("检查器件接触错误", "Check device error") & "(ETT002)")
                    End If
                    Return False
                ElseIf res <> gRes.Ok Then
                    Report2.Md = 0
                    ReportError(Lang("检查错误", "Check Error"), Lang("检查器件接触错误", "Check device error") & "(ETT003)")
                    Return False
                End If
                ' The requests are moved into the RunBy* fields and cleared, so the same request
                ' is not acted on twice; AutoRun reads RunByStart later.
                Report2.RunByStart = Report2.StartByAuto
                Report2.RunByRetry = Report2.RetryByAuto
                Report2.RunByVerify = Report2.VerifyByAuto
                Report2.StartByAuto = 0
                Report2.RetryByAuto = 0
                Report2.VerifyByAuto = 0
                Report2.StopByAuto = False
                mdAuto = 0
                ' Only the sockets the machine asked for stay active. Example: Md=&HFF and
                ' RunByStart=&H0F give mdAuto=&HF0 and Md=&H0F; AutoRun merges mdAuto back in at
                ' its end.
                If Report2.RunByStart > 0 Then
                    mdAuto = Report2.Md Xor Report2.RunByStart
                    Report2.Md = Report2.Md And Report2.RunByStart
                    Report2.MdStart = Report2.Md
                End If
                ' Per-socket codes are written directly: 254 for disabled sockets, 10 for sockets
                ' with contact or left out by the machine, and 11 for the rest.
                For i As Integer = 0 To mDev.Md - 1
                    If (Report2.MdNc And (2 ^ i)) Then
                        Report2.Res(i) = 254
                    ElseIf ((touchok And (2 ^ i)) > 0) Or ((mdAuto And (2 ^ i)) > 0) Then
                        Report2.Res(i) = 10
                    Else
                        Report2.Res(i) = 11
                    End If
                Next
                Report2.Oper = "CheckTouch"
                Report2.Ts = ""
                Report()
                NandDriver.LedOff(1)
                If checkTouchMaster Then NandDriver.LedMasterCard(False, False)
                Return True
            End If

            ' When StartByWait is on, the user is told that sockets without contact will be
            ' skipped after StartByWaitTimes seconds.
            If Report2.MassMode And mOpt.StartByWait Then
                Report2.Info = Lang("正在读取器件接触，按【量产模式自动忽略接触不良，等待时间" & mOpt.StartByWaitTimes.ToString & "秒】...", "Device contact is being read, press [Auto-ignore NG Touch, Waiting time " & mOpt.StartByWaitTimes.ToString & "s]...")
                ReportAlarm(Report2.Info, False)
            End If
            ' mdA has one bit for each socket, e.g. 8 sockets give 255.
            Dim mdA As Integer = 2 ^ mDev.Md - 1
            ' Arithmetic binds tighter than And, so this is (mdA - touchok) And (mdA - MdNc):
            ' untouched, enabled sockets. Example: mdA=255, touchok=&H0F, MdNc=&H80 gives &HF0 And
            ' &H7F = &H70, so LEDs 4-6 light.
            NandDriver.LedOn(0, mdA - touchok And (mdA - Report2.MdNc), 2)
            ' The master-card LED is lit while bit 256 reads as not touched.
            If checkTouchMaster Then
                If (touchok And 256) = 0 Then
                    NandDriver.LedMasterCard(True, True)
                Else
                    NandDriver.LedMasterCard(False, False)
                End If
            End If
            ' mOk is cleared before the loop so that only a user 'ignore' given during this wait
            ' ends it early.
            mOk = False
            ' Interval in milliseconds between repeated alarms about partly loaded sockets; the
            ' timer restarts after each alarm.
            Dim mAutoWaitingTimes As Integer = 100000
            t1 = My.Computer.Clock.TickCount
            While 1
                If mOk Then
                    ReportAlarm(Lang("用户操作忽略接触不良， 继续下一步操作...", "User ignore device of NG touch, continues To the Next Step..."), False)
                    mOk = False
                    Exit While
                Else
                    res = NandDriver.CheckTouch(ts, touchok, touchocv)
                    If isCancel(res, "ECM007") Then
                        If Not mCancel Then
                            Report2.Md = 0
                            ReportError(Lang("检查错误", "Check Error"), Lang("检查器件接触错误", "Check device error") & "(ETT004)")
                        End If
                        Return False
                    ElseIf res <> gRes.Ok Then
                        Report2.Md = 0
                        ReportError(Lang("检查错误", "Check Error"), Lang("检查器件接触错误", "Check device error") & "(ETT005)")
                        Return False
                    End If
                    ' Socket results and LEDs are rebuilt only when the contact mask changes.
                    ' touchPrev starts at 0, so the first non-empty reading always refreshes them.
                    If touchok <> touchPrev Then
                        touchPrev = touchok
                        For i As Integer = 0 To mDev.Md - 1
                            If (Report2.MdNc And (2 ^ i)) Then
                                Report2.Res(i) = &HFE
                            ElseIf (touchok And (2 ^ i)) Then
                                Report2.Res(i) = gRes.TouchOk
                            Else
                                Report2.Res(i) = gRes.TouchNg
                            End If
                        Next
                        NandDriver.LedOn(0, mdA - touchok And (mdA - Report2.MdNc), 2)
                        If checkTouchMaster Then
                            If (touchok And 256) = 0 Then
                                NandDriver.LedMasterCard(True, True)
                            Else
                                NandDriver.LedMasterCard(False, False)
                            End If
                        End If
                    End If
                    Report2.Oper = "CheckTouch"
                    Report2.Ts = ts
                    Report()
                    ' All required bits must stay set for more than 1000 ms; each branch below
                    ' that sees a missing bit either restarts t1 or uses its own timeout.
                    If (touchok And mdCheck) = mdCheck Then
                        If My.Computer.Clock.TickCount - t1 > 1000 Then
                            Report2.Oper = "CheckTouch"
                            ' The first 36 characters of the driver's status text are kept and a
                            ' fixed tail is added before the final report.
                            Report2.Ts = Mid(ts, 1, 36) & "FFFF"
                            Report2.Md = touchok And Report2.Md
                            Report()
                            Exit While
                        End If
                    ElseIf (Report2.MassMode And mOpt.StartByWait) Then
                        If (touchok And mdCheck) > 0 Then
                            If My.Computer.Clock.TickCount - t1 > mOpt.StartByWaitTimes * 1000 Then
                                ReportAlarm("量产模式自动忽略接触不良(" & Hex(touchok) & ")，已等待超时" & mOpt.StartByWaitTimes.ToString & "秒", False)
                                Exit While
                            End If
                        Else
                            ' No required socket is touched. If no enabled socket has contact
                            ' either, the wait simply restarts; contact on an enabled socket
                            ' outside mdCheck instead raises the repeating 100 s alarm.
                            If (touchok And mdA - Report2.MdNc) = 0 Then
                                t1 = My.Computer.Clock.TickCount
                            Else
                                If My.Computer.Clock.TickCount - t1 > mAutoWaitingTimes Then
                                    Report2.Info = Lang("编程器主机" & (Report2.AppId + 1).ToString & " 仍未放好全部芯片(" & Hex(touchok) & ")！已超时100s，重新计时...", "Programmer" & (Report2.AppId + 1).ToString & " still hasn't put all device in sockets(" & Hex(touchok) & ")! Timed out 100s, retiming...")
                                    ReportAlarm(Report2.Info, True)
                                    t1 = My.Computer.Clock.TickCount
                                End If
                            End If
                        End If
                    Else
                        ' Without StartByWait, any missing socket restarts the 1000 ms stability
                        ' window.
                        t1 = My.Computer.Clock.TickCount
                    End If
                End If
            End While
            Report2.Oper = "CheckTouch"
            Report2.Ts = ""
            Report()
            ' Elapsed seconds are counted from t0, so they include the whole wait.
            If Report2.MassMode Then
                Report2.Info = Lang("检查器件接触完成", "Already puted device device in sockets. ") & CalcAdNo(touchok, False) & "et." & Format((My.Computer.Clock.TickCount - t0) / 1000, "#0.00") & "s"
                ReportAlarm(Report2.Info, False)
            End If
            NandDriver.LedOff(1)
            If checkTouchMaster Then NandDriver.LedMasterCard(False, False)
            Return True
        Catch ex As Exception
            ' Any exception clears the socket mask, so the caller treats the run as having no
            ' devices, and logs both elapsed times, since the last timer restart and since entry.
            Report2.Md = 0
            ReportAlarm(ex.ToString, False)
            Report2.Info = Lang("检查器件接触错误(ETT0FF)!", "Check device touch error(ETT0FF)!") & gcAppName & " (" & gcAppVersion & ") : " & (My.Computer.Clock.TickCount - t1).ToString & "/" & (My.Computer.Clock.TickCount - t0).ToString
            ReportError(Lang("检查错误", "Check Error"), Report2.Info)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Waits for the finished devices to be taken out of the sockets, so that the next mass cycle
    ''' starts on fresh parts. It returns True when removal is seen and False on cancel or driver
    ''' error.
    ''' </summary>
    Friend Shadows Function CheckUnTouch() As Boolean
        Dim jo As Integer
        Dim jv As Integer
        Dim res As gRes
        Dim to1, tputo, t1 As Integer
        to1 = My.Computer.Clock.TickCount
        t1 = My.Computer.Clock.TickCount
        tputo = My.Computer.Clock.TickCount
        Dim msg As String = CalcAdNo(Report2.Md, False)
        ReportStart(Lang("等待取走", "Check Device"), Lang("烧录完成, 正在等待器件取走", "Program completed, waiting for device be pick up") & msg & "…")
        Report2.Oper = "CheckUnTouch"
        Try
            ' With an auto machine, removal is not sensed: the wait ends when the machine signals
            ' a stop or a new start, retry or verify request, and polls every 300 ms. Cancel
            ' returns False.
            If mOpt.StartByAuto Then
                Do
                    Thread.Sleep(300)
                    If mCancel Then
                        Return False
                    End If
                Loop Until (Report2.StopByAuto) Or (Report2.StartByAuto > 0) Or (Report2.RetryByAuto > 0) Or (Report2.VerifyByAuto > 0)
                ReportAlarm(Lang("自动机已经取走芯片", "Already picked up device by AUTO ") & "(" & Hex(Report2.StartByAuto) & "/" & Hex(Report2.RetryByAuto) & "/" & Hex(Report2.VerifyByAuto) & ")...", False)
                Report2.Oper = "CheckTouch"
                ' All sockets are marked as without contact so the next CheckTouch starts from an
                ' empty view.
                ResAll(gRes.TouchNg)
                Report2.Ts = ""
                Report()
                Return True
            ElseIf mOpt.StartByWait And mOpt.StartByWaitTimes = 0 Then
                If Not mCancel Then
                    Report2.Md = 0
                    Return False
                Else
                    Return True
                End If
            End If
            Dim ts As String = ""
            ' Polls every 100 ms. to1 moves forward while any socket from MdStart still reads as
            ' touched, so the loop ends only after 1000 ms with all of them empty.
            Do
                Thread.Sleep(100)
                t1 = My.Computer.Clock.TickCount
                res = NandDriver.CheckUnTouch(ts, jo, jv)
                If isCancel(res, "ECM008") Then
                    If Not mCancel Then
                        Report2.Md = 0
                        ReportError(Lang("检查错误", "Check Error"), Lang("检查器件取走错误", "Check device error") & "(ETU022)")
                    End If
                    Return False
                ElseIf res <> gRes.Ok Then
                    Report2.Md = 0
                    ReportError(Lang("检查错误", "Check Error"), Lang("检查器件取走错误", "Check device pick up error") & "(ETU023)")
                    Return False
                ElseIf (jo And Report2.MdStart) = 0 Then
                    If My.Computer.Clock.TickCount - to1 >= 1000 Then Exit Do
                Else
                    to1 = My.Computer.Clock.TickCount
                End If
            Loop
            Report2.TipAll = Lang("已取器件", "Picked up deivce")
            ' tputo is never reset, so the time shown covers the whole removal wait.
            Report2.Info = Lang("已取走器件。", "Already picked up device. ") & "et." & Format((My.Computer.Clock.TickCount - tputo) / 1000, "#0.00") & "s" & "   " & "(" & Now.ToString & ")"
            ReportAlarm(Report2.Info, False)
            Return True
        Catch ex As Exception
            ' As in CheckTouch, an exception clears Report2.Md and reports both timers.
            Report2.Md = 0
            ReportAlarm(ex.ToString, False)
            Report2.Info = Lang("检查器件接触错误(ETU0FF)！", "Check device touch error(ETU0FF)!") & gcAppName & " (" & gcAppVersion & ") : " & (My.Computer.Clock.TickCount - t1).ToString & "/" & (My.Computer.Clock.TickCount - to1).ToString
            ReportError(Lang("检查错误", "Check Error"), Report2.Info)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Prepares a single operation on the sockets chosen by AdNoOnce. It resets cancel, ok and busy
    ''' flags and leaves mass mode off before InitReport.
    ''' </summary>
    Private Function OperStart() As Boolean
        mCancel = False
        NandDriver.Cancel = False
        mOk = False
        mBusy = True
        Report2.MassMode = False
        ' AdNoOnce 0 selects every socket; otherwise it is 1-based, e.g. AdNoOnce=3 gives Md=4
        ' (socket 2).
        If mAppIni.AdNoOnce = 0 Then '0- All
            Report2.Md = 2 ^ mDev.Md - 1
        Else
            Report2.Md = 2 ^ (mAppIni.AdNoOnce - 1)
        End If
        ' Disabled sockets are masked out. Example: Md=&HFF with MdNc=&H81 gives &H7E; the 255
        ' base limits the mask to eight sockets.
        Report2.Md = (Report2.Md) And (255 - mOpt.MdNc(Report2.AppId))
        Report2.MdStart = Report2.Md
        InitReport()
        Return True
    End Function
    ''' <summary>
    ''' The same setup as OperStart, driven by AdNo, with every socket forced in mass mode. It also
    ''' sizes the bad-block table and computes the programming parameters; its result is CalcPar's
    ''' result.
    ''' </summary>
    Private Function AutoStart() As Boolean
        mCancel = False
        NandDriver.Cancel = False
        mOk = False
        mBusy = True
        If mAppIni.AdNo = 0 Or Report2.MassMode Then '0- All
            Report2.Md = 2 ^ mDev.Md - 1
        Else
            Report2.Md = 2 ^ (mAppIni.AdNo - 1)
        End If
        Report2.Md = (Report2.Md) And (255 - mOpt.MdNc(Report2.AppId))
        Report2.MdStart = Report2.Md
        InitReport()
        ' ReDim with upper bound N*8-1 gives SizeNandBlockSum(0)*8 entries, cleared on every
        ' start.
        ReDim BadBlockTable(mDev.SizeNandBlockSum(0) * 8 - 1)
        Dim aBo As Boolean = True
        If aBo Then aBo = CalcPar(mPar, mOpt.SelectArea)
        Return aBo
    End Function
    ''' <summary>
    ''' Runs one programming pass over Report2.Md: device start, then the optional ID check,
    ''' bad-block scan, blank check, erase, program, verify and last erase, each set by mAppIni. A
    ''' False result skips the later steps.
    ''' </summary>
    Private Function AutoRun() As Boolean
        ' The socket mask from before StartProgram is kept so that sockets left out by the auto
        ' machine can be restored at the end.
        Dim md0 As Integer = Report2.Md
        Dim md As Integer
        Dim otpRead(4) As Byte
        Dim aBo As Boolean = True
        aBo = StartProgram(eVppRampTime.Vpp00ms, False)
        ' md0 becomes the sockets the machine did not request; e.g. md0=&HFF and RunByStart=&H0F
        ' leave &HF0. If no requested socket is still active after start, the pass is marked as
        ' failed.
        If Report2.RunByStart > 0 Then
            md0 = md0 Xor Report2.RunByStart
            If Report2.Md = 0 Then
                aBo = False
            End If
        End If
        ' The bad-block table and the eight-entry mBadBlocks are reset before each pass, so
        ' results from the previous cycle are not carried over.
        ReDim BadBlockTable((mDev.SizeNandBlockSum(0) * 8) - 1)
        ReDim mBadBlocks(7)
        ' After a passing ID check, the active sockets are powered one by one; the mask and OTP
        ' bytes it returns are not used here.
        If aBo And mAppIni.CheckId Then
            aBo = CheckDevice(mAppIni.StopById)
            If aBo And Report2.Md > 0 Then
                NandDriver.PowerOnOneByOne(Report2.Md, False, md, otpRead)
            End If
        End If

        ' The bad-block scan runs after an unlock called with False, then unlocks again with the
        ' configured IntEccEnable. The ByOne flag chooses between the two scan routines.
        If aBo And mAppIni.CheckBadBlock Then
            aBo = SpiNandUnlock(Report2.Md, False)
            If mAppIni.CheckBadBlockByOne Then
                aBo = CheckNandBadBlock()
            Else
                aBo = CheckNandBadBlockMd()
            End If
            If aBo Then aBo = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
        End If

        If aBo And mAppIni.Blank Then
            aBo = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            aBo = BlankNandBlock0()
        End If
        If aBo And mAppIni.EraseAll Then
            aBo = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            ' The flags are inverted: the erase is told whether a bad-block scan was already done
            ' and whether a check after erase follows.
            aBo = EraseNand(Not mAppIni.CheckBadBlock, Not mAppIni.EraseCheckBadBlock)
            If aBo And mAppIni.EraseCheckBadBlock Then
                ' Before the check after erase, SPI NAND parts are powered on one by one again, as
                ' after the ID check.
                If aBo And Report2.Md > 0 And UCase(mDev.types) = "SPINAND" Then
                    NandDriver.PowerOnOneByOne(Report2.Md, False, md, otpRead)
                End If
                aBo = SpiNandUnlock(Report2.Md, False)
                If mAppIni.EraseCheckBadBlockByOne Then
                    aBo = CheckNandBadBlock()
                Else
                    aBo = CheckNandBadBlockMd()
                End If
                If aBo Then aBo = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            End If
            If aBo And mAppIni.EraseBlank Then
                aBo = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
                aBo = BlankNand()
            End If
        End If
        If aBo And mAppIni.Program Then
            aBo = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            aBo = WriteNand(mAppIni.ProgramVerify, mAppIni.AccessUserBlocks)
        End If
        If aBo And mAppIni.Verify Then
            aBo = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            aBo = VerifyNand(mAppIni.AccessUserBlocks, True)
        End If
        ' The extra erase pass runs only when the application name contains 'eraselast'. The loop
        ' runs EraseLastCount+1 times (0 To n), and only the last result is kept.
        If InStr(LCase(gcAppName), "eraselast") > 0 Then
            If aBo And mAppIni.EraseLast Then
                aBo = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
                For i As Integer = 0 To mAppIni.EraseLastCount
                    aBo = EraseNand(False, True)
                Next
            End If
        End If
        ' For a machine-driven run, the sockets left out earlier are merged back into Md and the
        ' pass is reported as a success whatever the steps returned, so those sockets stay in play
        ' next cycle.
        If Report2.RunByStart > 0 Then
            Report2.Md = md0 Or Report2.Md
            Report2.RunByStart = 0
            aBo = True
        End If
        Return aBo
    End Function
    ''' <summary>
    ''' Runs one automatic pass outside mass mode. The partition table is loaded only when program
    ''' or verify is on. StopProgram is always called with the final result, including when setup
    ''' fails.
    ''' </summary>
    Friend Sub AutoProgram()
        Report2.MassMode = False
        Dim aBo As Boolean = True
        aBo = AutoStart()
        If aBo And (mAppIni.Program Or mAppIni.Verify) Then
            aBo = LoadPartTable()
        End If
        If aBo Then
            aBo = AutoRun()
        End If
        StopProgram(aBo)
    End Sub
    ''' <summary>
    ''' The mass-production loop: it prepares once, then repeats program pass, result handling and
    ''' removal wait until cancel, a communication or adapter error, or an exception ends it. Each
    ''' exit path reaches StopMass.
    ''' </summary>
    Friend Sub MassProgram()
        Try
            Report2.MassMode = True
            ' Pending auto-machine requests are cleared so that a stale request cannot start the
            ' first cycle.
            Report2.StartByAuto = 0
            Report2.StopByAuto = False
            Report2.RetryByAuto = 0
            Report2.RunByRetry = 0
            Report2.VerifyByAuto = 0
            ' MassMode was just set, so all sockets are always selected here; AutoStart recomputes
            ' the same mask.
            If mAppIni.AdNo = 0 Or Report2.MassMode Then '0- All
                Report2.Md = 2 ^ mDev.Md - 1
            Else
                Report2.Md = 2 ^ (mAppIni.AdNo - 1)
            End If
            Report2.Md = Report2.Md And (255 - Report2.MdNc)
            Report2.MdStart = Report2.Md

            Dim aBo As Boolean
            aBo = AutoStart()
            If aBo And (mAppIni.Program Or mAppIni.Verify) Then
                aBo = LoadPartTable()
            End If
            ' A failed setup returns without StopMass; StopProgram runs only if the failure came
            ' from a cancel.
            If Not aBo Then
                If mCancel Then StopProgram(aBo)
                Return
            End If
            Report2.Oper = "CheckTouch"
            ResAllByMd(gRes.TouchNg)
            Report2.Ts = ""
            Report()
            InitReport()
            ' Per-socket CID history and the stop counters are reset for all eight socket slots at
            ' the start of a session.
            For j As Integer = 0 To 7
                mCid(j) = ""
                mCidOld(j) = ""
            Next
            ReDim mMdStopByNgCont(7)
            mErrorByAdapter = False
            mMassNum = 0
            ReportStartMass(Lang("开始量产", "Mass Start"), Lang("开始量产烧录 ", "Start Mass Program ") & mDev.Device & ", " & gcAppName & " …" & "   (" & Now.ToString & ")")
            Do
                If mMassNum > 0 Then
                    ReportStartMass("开始量产", "正在量产烧录 " & mDev.Device & ", " & mMassNum.ToString & " …" & "   (" & Now.ToString & ")")
                End If
                ' Each cycle starts again from all enabled sockets, so a socket that dropped out
                ' last cycle is tried again.
                If mAppIni.AdNo = 0 Or Report2.MassMode Then '0- All
                    Report2.Md = 2 ^ mDev.Md - 1
                Else
                    Report2.Md = 2 ^ (mAppIni.AdNo - 1)
                End If
                Report2.Md = (Report2.Md) And (255 - mOpt.MdNc(Report2.AppId))
                Report2.MdStart = Report2.Md
                ' These per-cycle error masks are cleared before the pass and read by
                ' ErrorByCidOptBlank after it.
                mMdErrorByCid = 0
                mMdErrorByOtp = 0
                mMdErrorByBlank = 0
                aBo = AutoRun()
                ErrorByCidOptBlank()
                mMassNum += 1
                StopProgram(aBo)
                ' Cancel and hardware errors are checked after StopProgram, so the finished cycle
                ' is always reported before the loop ends.
                If mCancel Then GoTo Label_Exit
                If Report2.CommError Or mErrorByAdapter Then
                    ReportAlarm("Stop Mass Program(EMP001): " & Hex(Report2.Md) & "/" & mCancel.ToString & "/" & Report2.CommError.ToString & "/" & mErrorByAdapter.ToString & " …" & "   (" & Now.ToString & ")", False)
                    GoTo Label_Exit
                End If
                ' The next cycle starts only after the devices are taken out (or the auto machine
                ' signals). Cancel during this wait closes the job through StopProgram.
                aBo = CheckUnTouch()
                If mCancel Then
                    StopProgram(aBo)
                    GoTo Label_Exit
                End If
            Loop Until Report2.CommError
            ReportAlarm("Stop Mass Program(EMP002): " & Hex(Report2.Md) & "/" & mCancel.ToString & "/" & Report2.CommError.ToString & "/" & mErrorByAdapter.ToString & " …" & "   (" & Now.ToString & ")", False)
' Cancel and error exits jump here, past the EMP002 alarm, which is only logged when the loop
' itself ends.
Label_Exit:
            StopMass()
            ReportStartMass(Lang("停止量产", "Mass Stop"), Lang("停止量产烧录 ", "Stop Mass Program") & mDev.Device & ", " & mMassNum.ToString & " …" & "   (" & Now.ToString & ")")
        Catch ex As Exception
            Report2.Md = 0
            StopMass()
            ReportAlarm(ex.ToString, False)
            ReportError(Lang("量产错误", "Mass Error"), Lang("量产烧录错误(EMP000)：", "Mass Program Error(EMP000)："))
        End Try
    End Sub
    ''' <summary>
    ''' Sets every socket result to 255, sets the color to green and sends one final report to end
    ''' the mass session view.
    ''' </summary>
    Private Sub StopMass()
        Report2.Oper = "StopMass"
        ResAll(255)
        Report2.Color = (gColor.Green)
        Report()
    End Sub

    ''' <summary>
    ''' Reads one socket's device into the buffer and makes it the current image. A verify after the
    ''' read and a register lock for SPI NAND are optional.
    ''' </summary>
    Friend Sub ReadFlash()
        ReDim BadBlockTable(mDev.SizeNandBlockSum(0) * 8 - 1)
        mCancel = False
        NandDriver.Cancel = False
        mOk = False
        mBusy = True
        Report2.MassMode = False
        ' Only one socket is read. AdNoOnce 0 is turned into 1, i.e. socket 0, and written back so
        ' the setting shows the socket actually used.
        Dim q As Integer = mAppIni.AdNoOnce - 1
        If q < 0 Then q = 0
        mAppIni.AdNoOnce = q + 1
        Report2.Md = (2 ^ q)
        Report2.MdStart = Report2.Md
        ' A disabled socket ends the job right here, before StartProgram and without StopProgram.
        If (Report2.Md And mOpt.MdNc(Report2.AppId)) > 0 Then
            ReportAlarm(q, Lang("已禁用, 不能读取", "Disabled, can't be read."), False)
            Return
        End If
        Dim bok As Boolean = StartProgram(eVppRampTime.Vpp00ms, False)
        If bok And mAppIni.CheckIdOnce Then bok = CheckDevice(mAppIni.StopByIdOnce)
        ' The buffer is filled with 255 before reading, so areas that are not read keep that
        ' value.
        If bok Then bok = ClearBuffer(255)
        If bok Then bok = LoadPartTable()
        If bok And mAppIni.CheckBadBlockOnce Then
            bok = SpiNandUnlock(Report2.Md, False)
            If mAppIni.CheckBadBlockOnceByOne Then
                bok = CheckNandBadBlock()
            Else
                bok = CheckNandBadBlockMd()
            End If
            If bok Then bok = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
        End If
        If bok Then
            bok = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
        End If
        If bok Then
            ' The project and image details are cleared, and the interface is told the buffer is
            ' being replaced, before any data is read.
            mOpt.ProjectName = ""
            mOpt.ImageName = ""
            mOpt.NoneBuffer = False
            mOpt.ChecksumValue = Nothing
            ReDim mOpt.FileName(UBound(mDev.SizeNand))
            mOpt.FileName(0) = Lang("正被读入数据代替...", "Reading device...")
            Report2.Oper = "GetOptFromApp"
            Report()
            ' ChecksumValue gets nine entries (0 To 8) for the read to fill.
            ReDim mOpt.ChecksumValue(8)
            bok = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            ' Hardcopy mode reads every block as it is; the other modes skip bad blocks. The same
            ' choice picks the verify routine below.
            If mAppIni.SkipBadBlockMode = gBadBlockMode.Hardcopy Then
                bok = ReadNandAllBlocks(True)
            Else
                bok = ReadNandSkipBadBlock()
            End If
            If bok Then
                ReDim mOpt.FileName(UBound(mDev.SizeNor))
                mOpt.FileName(0) = Lang("已被读入数据代替", "Replaced by device data")
                Report2.Oper = "GetOptFromApp"
                Report()
            Else
                mOpt.ChecksumValue = Nothing
                ReDim mOpt.FileName(UBound(mDev.SizeNor))
                mOpt.FileName(0) = Lang("已被读入数据代替(部分容量)", "Partial capacity replaced by device data")
                Report2.Oper = "GetOptFromApp"
                Report()
            End If
            If bok And mAppIni.VerifyOnce Then
                bok = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
                If mAppIni.SkipBadBlockMode = gBadBlockMode.Hardcopy Then
                    bok = VerifyNandAllBlocks(mAppIni.StopBySwapBits)
                Else
                    bok = VerifyNand(mAppIni.AccessUserBlocks, True)
                End If
            End If
            ' SpiNandLockReg runs only for devices whose type is SPINAND and only after every
            ' earlier step passed.
            If bok Then
                If UCase(mDev.types) = "SPINAND" Then bok = SpiNandLockReg()
            End If
        End If
        Report2.Oper = "ReadFlash"
        StopProgram(bok)
    End Sub

    ''' <summary>
    ''' Checks that the selected sockets are blank. OperStart chooses the sockets; the ID check and
    ''' bad-block scan are optional, and an unlock comes just before BlankNand.
    ''' </summary>
    Friend Sub BlankFlash()
        ReDim BadBlockTable(mDev.SizeNandBlockSum(0) * 8 - 1)
        Dim bok As Boolean = OperStart()
        If bok Then bok = StartProgram(eVppRampTime.Vpp00ms, False)
        If bok Then
            If mAppIni.CheckIdOnce Then
                bok = CheckDevice(mAppIni.StopByIdOnce)
                If bok And Report2.Md > 0 Then
                    Dim md As Integer
                    Dim otpRead(4) As Byte
                    NandDriver.PowerOnOneByOne(Report2.Md, False, md, otpRead)
                End If
            End If
            If bok And mAppIni.CheckBadBlockOnce Then
                bok = SpiNandUnlock(Report2.Md, False)
                If mAppIni.CheckBadBlockOnceByOne Then
                    bok = CheckNandBadBlock()
                Else
                    bok = CheckNandBadBlockMd()
                End If
                If bok Then bok = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            End If
            If bok Then bok = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            If bok Then
                bok = BlankNand()
            End If
        End If
        ' StopProgram runs even if OperStart or device start failed, so the job is always closed.
        StopProgram(bok)
    End Sub

End Class
