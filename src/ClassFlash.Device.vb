' Runs erase, program, verify and ID-check jobs on NAND sockets. Each job is built as OperStart,
' StartProgram, an optional device check, an optional bad-block scan, the main NAND pass and
' StopProgram, and each step runs only while the previous result is still True. Report2.Md is a
' shared bitmask of active sockets. CheckDevice clears the bit of any socket whose ID or UID check
' fails, so later steps only reach the sockets that remain. CheckDevice also stores three register
' bytes per socket in mSpiReg at offset 8 × socket, and both UID readers reuse byte 1 of that
' slot, so they depend on CheckDevice having run first.
Imports System.Threading
Imports GALNEVIA.ModuleApp
Imports GALNEVIA.ModuleCommon
Imports UP2013Module.ModuleDLL

Partial Friend Class ClassFlash

    Friend Sub EraseFlash()
        ' ReDim discards any previous contents, so each job starts with a fresh table of
        ' SizeNandBlockSum(0) × 8 entries; for example, 1024 gives indices 0 to 8191.
        ReDim BadBlockTable(mDev.SizeNandBlockSum(0) * 8 - 1)

        Dim tRtn As Boolean

        Dim AdNo As Integer
        ' Scratch socket index and buffer handed to PowerOnOneByOne; this method never reads back
        ' the values it returns.
        Dim rbuf(4) As Byte

        ' Each step below runs only while tRtn is still True, so the first failure skips
        ' everything up to StopProgram, which always runs and receives the final flag.
        tRtn = OperStart()
        If tRtn Then tRtn = StartProgram(0, False)

        ' The device check is optional, and StopByIdOnce is passed to CheckDevice as its StopById
        ' argument. If any socket is still active afterwards, the surviving mask is powered one by
        ' one.
        If tRtn And mAppIni.CheckIdOnce Then
            tRtn = CheckDevice(mAppIni.StopByIdOnce)
            If tRtn And Report2.Md > 0 Then NandDriver.PowerOnOneByOne(Report2.Md, False, AdNo, rbuf)
        End If

        ' The scan runs after SpiNandUnlock with False, and CheckBadBlockOnceByOne picks
        ' CheckNandBadBlock over CheckNandBadBlockMd. On success the unlock is repeated with
        ' IntEccEnable, so the following steps run with the configured setting.
        If tRtn And mAppIni.CheckBadBlockOnce Then
            tRtn = SpiNandUnlock(Report2.Md, False)
            If mAppIni.CheckBadBlockOnceByOne Then
                tRtn = CheckNandBadBlock()
            Else
                tRtn = CheckNandBadBlockMd()
            End If

            If tRtn Then tRtn = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
        End If

        '开始擦除
        If tRtn Then
            tRtn = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)

            ' Both flags are inverted: the first argument is True when no scan was done before the
            ' erase, and the second is True when no scan follows it.
            tRtn = EraseNand(Not mAppIni.CheckBadBlockOnce, Not mAppIni.EraseCheckBadBlockOnce)

            ' Only parts whose type is SPINAND (compared case-insensitively through UCase), with
            ' at least one active socket, get this extra power step.
            If tRtn And Report2.Md > 0 And UCase(mDev.types) = "SPINAND" Then NandDriver.PowerOnOneByOne(Report2.Md, False, AdNo, rbuf) '芯片搬离
        End If

        '全片擦除后检查坏块
        If tRtn And mAppIni.EraseCheckBadBlockOnce Then
            ' Same SPINAND-only power step, repeated just before the post-erase scan.
            If tRtn And Report2.Md > 0 And UCase(mDev.types) = "SPINAND" Then NandDriver.PowerOnOneByOne(Report2.Md, False, AdNo, rbuf) '芯片上电

            tRtn = SpiNandUnlock(Report2.Md, False)
            If mAppIni.EraseCheckBadBlockOnceByOne Then
                tRtn = CheckNandBadBlock()
            Else
                tRtn = CheckNandBadBlockMd()
            End If

            If tRtn Then tRtn = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
        End If

        '全片校验
        If tRtn And mAppIni.EraseBlankOnce Then
            ' The blank check runs after an unlock with IntEccEnable, and its result alone becomes
            ' the flag passed to StopProgram.
            tRtn = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            tRtn = BlankNand()
        End If

        StopProgram(tRtn)
    End Sub

    ''' <summary>
    ''' Same frame as EraseFlash, except that the partition table is loaded and CalcPar fills mPar
    ''' for the selected area before any device access. A failure there ends the job before the chip
    ''' is touched.
    ''' </summary>
    Friend Sub ProgramFlash()
        ReDim BadBlockTable(mDev.SizeNandBlockSum(0) * 8 - 1)

        Dim tRtn As Boolean
        Dim AdNo As Integer
        Dim rbuf(4) As Byte

        tRtn = OperStart()
        If tRtn Then tRtn = StartProgram(0, False)
        If tRtn Then tRtn = LoadPartTable()
        If tRtn Then tRtn = CalcPar(mPar, mOpt.SelectArea)

        If tRtn And mAppIni.CheckIdOnce Then
            tRtn = CheckDevice(mAppIni.StopByIdOnce)
            If tRtn And Report2.Md > 0 Then NandDriver.PowerOnOneByOne(Report2.Md, False, AdNo, rbuf)
        End If

        If tRtn And mAppIni.CheckBadBlockOnce Then
            tRtn = SpiNandUnlock(Report2.Md, False)
            If mAppIni.CheckBadBlockOnceByOne Then
                tRtn = CheckNandBadBlock()
            Else
                tRtn = CheckNandBadBlockMd()
            End If

            If tRtn Then tRtn = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
        End If

        '再开始烧录
        If tRtn Then
            tRtn = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            ' ProgramVerifyOnce and AccessUserBlocks go straight to WriteNand; the separate full
            ' verify below runs only when VerifyOnce is set.
            tRtn = WriteNand(mAppIni.ProgramVerifyOnce, mAppIni.AccessUserBlocks)
        End If

        '最后校验
        If tRtn And mAppIni.VerifyOnce Then
            tRtn = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
            tRtn = VerifyNand(mAppIni.AccessUserBlocks, True)
        End If

        StopProgram(tRtn)
    End Sub

    ''' <summary>
    ''' Unlike erase and program, the bad-block scan here is not gated by CheckBadBlockOnce. It
    ''' always runs before verifying, and CheckBadBlockByOne chooses which scan routine is used.
    ''' </summary>
    Friend Sub VerifyFlash()
        ReDim BadBlockTable(mDev.SizeNandBlockSum(0) * 8 - 1)

        Dim tRtn As Boolean
        Dim AdNo As Integer
        Dim rbuf(4) As Byte

        tRtn = OperStart()
        If tRtn Then tRtn = StartProgram(0, False)
        If tRtn Then tRtn = LoadPartTable()
        If tRtn Then tRtn = CalcPar(mPar, mOpt.SelectArea)

        If tRtn And mAppIni.CheckIdOnce Then
            tRtn = CheckDevice(mAppIni.StopByIdOnce)
            If tRtn And Report2.Md > 0 Then NandDriver.PowerOnOneByOne(Report2.Md, False, AdNo, rbuf)
        End If

        If tRtn Then
            tRtn = SpiNandUnlock(Report2.Md, False)
            If mAppIni.CheckBadBlockByOne Then
                tRtn = CheckNandBadBlock()
            Else
                tRtn = CheckNandBadBlockMd()
            End If

            If tRtn Then tRtn = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)

            '再开始校验
            If tRtn Then
                tRtn = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
                tRtn = VerifyNand(mAppIni.AccessUserBlocks, True)
            End If
        End If

        StopProgram(tRtn)
    End Sub

    ''' <summary>
    ''' The device check always runs here, not gated by CheckIdOnce, while the bad-block scan stays
    ''' optional.
    ''' </summary>
    Friend Sub CheckId()
        ReDim BadBlockTable(mDev.SizeNandBlockSum(0) * 8 - 1)

        Dim tRtn As Boolean

        tRtn = OperStart()
        If tRtn Then tRtn = StartProgram(0, False)
        If tRtn Then tRtn = CheckDevice(mAppIni.StopByIdOnce)

        '检查坏块
        If tRtn And mAppIni.CheckBadBlockOnce Then
            tRtn = SpiNandUnlock(Report2.Md, False)
            If mAppIni.CheckBadBlockOnceByOne Then
                tRtn = CheckNandBadBlock()
            Else
                tRtn = CheckNandBadBlockMd()
            End If
            If tRtn Then tRtn = SpiNandUnlock(Report2.Md, mAppIni.IntEccEnable)
        End If

        StopProgram(tRtn)
        ' Only a successful check sets Report2.Oper to GetOptFromApp and sends one more Report
        ' after StopProgram.
        If tRtn Then
            Report2.Oper = "GetOptFromApp"
            Report()
        End If
    End Sub

    ''' <summary>
    ''' Checks every socket whose bit is set in Report2.Md and returns True when at least one bit is
    ''' still set at the end. A failing socket is removed from the mask instead of ending the loop,
    ''' so one bad chip does not stop the others.
    ''' </summary>
    Private Function CheckDevice(StopById As Boolean) As Boolean
        ReportStart("检查器件", "正在检查器件" & CalcAdNo(Report2.Md, False) & " .....")
        ' Timeouts and the active mask are handed to the driver before any socket is read.
        NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 1000)
        NandDriver.SetMd(Report2.Md)

        '读取ID
        If UCase(mDev.types) = "NAND" Then NandDriver.SelectCeNand(0) 'nand

        Dim i As Integer
        Dim bRtn As Boolean
        Dim rbuf(4) As Byte
        Dim AdNo As Integer
        Dim pAdPass As Integer

        Dim SR(2) As Byte

        Dim IdManuNand As String, IdDevNand As String
        Dim tIdManuNand As String = ""
        Dim tIdDevNand As String = ""
        Dim tIdManuNandErr As String, tIdDevNandErr As String

        ' Parallel arrays: tIdNameStr(i) labels ID-read variant i, and IdManuNor is looked up in
        ' tIdDevNandStr to choose which variant to try first.
        Dim tIdNameStr() As String = {"(w9Fr00)", "(w9Fw00)", "(w9F)", "(w9Fw01)", "(w9Fw01r00)"}
        Dim tIdDevNandStr() As String = {"X", "9F00", "9F", "9F01", "9F0100"}
        Dim k As Integer
        Dim tU As Integer
        Dim tModeAdNoStr As String

        Dim Uid(15) As Byte
        Dim tNum As Integer, tNum2 As Integer
        ' Labels for the UID read path, indexed by tNum after IsUidSuport.
        Dim tUidSearchArray() As String = {"rC", "rP"}

        For AdNo = 0 To mDev.Md - 1
            ' tU is this socket's bit in Report2.Md; for example, AdNo 2 gives 4. Clearing uses
            ' And (255 - tU), so a mask of 5 becomes 1.
            tU = 2 ^ AdNo
            If Report2.Md And tU Then
                IdManuNand = ""
                IdDevNand = ""
                tIdManuNandErr = ""
                tIdDevNandErr = ""
                tModeAdNoStr = ""
                bRtn = False

                ' If IdManuNor is not in the list, IndexOf returns -1, which the Case Else branch
                ' turns into i = 0 with k raised, so the plain order 0 to 4 follows.
                i = Array.IndexOf(tIdDevNandStr, mDev.IdManuNor)
                k = 0
                ' The preferred variant is tried first, then the variants from 0 upward. For
                ' example, IdManuNor "9F01" gives i = 3 and tries 3, 0, 1, 2, 3, 4. A preferred
                ' index of 4, the last one, gets no fallback, because a mismatch there ends the
                ' loop.
                Do While i < tIdNameStr.Length
                    tIdManuNand = ""
                    tIdDevNand = ""
                    Select Case i
                        Case 0
                            bRtn = SpiNandReadId_w9Fr00(AdNo, tIdManuNand, tIdDevNand)
                        Case 1
                            bRtn = SpiNandReadId_w9Fw00(AdNo, tIdManuNand, tIdDevNand)
                        Case 2
                            bRtn = SpiNandReadId_w9Fr3B(AdNo, tIdManuNand, tIdDevNand)
                        Case 3
                            bRtn = SpiNandReadId_w9Fw01(AdNo, tIdManuNand, tIdDevNand)
                        Case 4
                            bRtn = SpiNandReadId_w9Fw01r00(AdNo, tIdManuNand, tIdDevNand)
                        Case Else
                            i = 0
                            k += 1
                            Continue Do
                    End Select

                    ' Database IDs of X/X or FF/FF accept whatever the first read returns, and
                    ' only the values read are reported.
                    If (mDev.IdManuNand = "X" And mDev.IdDevNand = "X") Or (mDev.IdManuNand = "FF" And mDev.IdDevNand = "FF") Then
                        tModeAdNoStr = Lang("读取到器件", "Readed Device") & " MID=" & tIdManuNand & ", DID=" & tIdDevNand & tIdNameStr(i)
                        bRtn = True
                        Exit Do
                    End If

                    ' And binds before Or, so this catches MID 00 with DID starting 0000, or MID
                    ' FF with DID starting FFFF. Such a read moves on to the next variant, or
                    ' drops the socket if this was the last variant.
                    If tIdManuNand = "00" And Left(tIdDevNand, 4) = "0000" Or tIdManuNand = "FF" And Left(tIdDevNand, 4) = "FFFF" Then
                        If i < UBound(tIdNameStr) Then
                            ReportAlarm(AdNo, "器件ID不匹配 (MID=" & tIdManuNand & "h, DID=" & tIdDevNand & "h), 切换指令读取..", False)
                            GoTo NextCmd
                        Else
                            '修改工作状态
                            Report2.Md = Report2.Md And (255 - tU)
                            ReportError(AdNo, "ID错误", "检查器件错误[ERD0003]！器件ID不匹配 (MID=" & tIdManuNand & "h, DID=" & tIdDevNand & "h)，请重放有效器件...")
                            bRtn = False
                            Exit Do
                        End If
                    End If

                    ' Only as many characters as the database ID holds are compared; for example,
                    ' a read DID "B148C8" matches "B148" through Left 4.
                    IdManuNand = Left(tIdManuNand, mDev.IdManuNand.Length)
                    IdDevNand = Left(tIdDevNand, mDev.IdDevNand.Length)
                    If IdManuNand <> mDev.IdManuNand Or IdDevNand <> mDev.IdDevNand Then '不正确
                        ' Each mismatching read is appended with an h/ separator, so the final
                        ' error lists every value seen. A trailing 00 byte is trimmed from the DID
                        ' before it is added.
                        tIdManuNandErr = tIdManuNandErr & tIdManuNand & "h/"
                        If Right(tIdDevNand, 2) = "00" Then tIdDevNand = Left(tIdDevNand, tIdDevNand.Length - 2)
                        tIdDevNandErr = tIdDevNandErr & tIdDevNand & "h/"

                        If i < UBound(tIdNameStr) Then
                            ReportAlarm(AdNo, "器件ID不匹配 (MID=" & tIdManuNand & "h, DID=" & tIdDevNand & "h), 切换指令读取...", False)
                            GoTo NextCmd
                        Else
                            '修改工作状态
                            Report2.Md = Report2.Md And (255 - tU)
                            ' Drops the final slash from each accumulated list before the lists go
                            ' into the error text.
                            tIdManuNandErr = Left(tIdManuNandErr, tIdManuNandErr.Length - 1)
                            tIdDevNandErr = Left(tIdDevNandErr, tIdDevNandErr.Length - 1)
                            ReportError(AdNo, "ID错误", "检查器件错误[ERD0004]！读取到器件ID不匹配数据库, 可能值: MID=" & tIdManuNandErr & ", DID=" & tIdDevNandErr & ", 请联系厂商...")
                            bRtn = False
                            Exit Do
                        End If
                    Else
                        tModeAdNoStr = Lang("读取器件正确标识", "Readed correct device") & " MID=" & IdManuNand & ", DID=" & IdDevNand
                        bRtn = True
                        Exit Do
                    End If

NextCmd:
                    ' After the first attempt at a preferred index above 0, the loop jumps back to
                    ' variant 0; otherwise it steps forward. k counts attempts and only matters
                    ' for this first jump.
                    If k = 0 And i > 0 Then
                        i = 0
                    Else
                        i += 1
                    End If
                    k += 1
                Loop

                ' When no variant matched, the remaining active sockets are powered through
                ' PowerOn0Ms, and the register and UID reads are skipped for this socket.
                If Not bRtn Then
                    If Report2.Md > 0 Then NandDriver.PowerOn0Ms(Report2.Md, False, pAdPass, rbuf)
                    Continue For
                End If
                ' SR is resized to 8 bytes, but SpiNandReadRegister fills only bytes 0 to 2, and
                ' only those 3 are copied into this socket's 8-byte slot of mSpiReg.
                ReDim SR(7)
                bRtn = SpiNandReadRegister(AdNo, SR)
                Array.Copy(SR, 0, mSpiReg, 8 * AdNo, 3)

                tNum = 0
                tNum2 = 0
                ' The UID is read only when the register read succeeded and CheckUid is set.
                If bRtn And mAppIni.CheckUid Then
                    ReDim Uid(15)
                    Dim tBuf(511) As Byte
                    ' A tNum of 1 uses the page reader directly. Otherwise the cache reader is
                    ' tried first, and if it finds no valid UID the page reader follows, with
                    ' tNum2 counting that fallback. For example, tNum 0 with one fallback is
                    ' labelled rC1 in the report.
                    IsUidSuport(mDev.Device, mDev.Manu, tNum)
                    If tNum = 1 Then
                        bRtn = clsSpi_ReadUid_ReadOptPage(AdNo, Uid, tBuf)
                    Else
                        bRtn = clsSpi_ReadUid_ReadOtpCache(AdNo, Uid, tBuf)
                        If bRtn = False Then
                            bRtn = clsSpi_ReadUid_ReadOptPage(AdNo, Uid, tBuf)
                            tNum2 = tNum2 + 1
                        End If
                    End If

                    If bRtn = False Then
                        '没有数据
                        If InStr(UCase(Report2.OperByUpMain), "READ") > 0 Then
                            ReportAlarm(AdNo, "读取器件UID数据不正确(" & HexALL(tBuf, 0, 20) & ")！该芯片可能没有UID...", False)
                            GoTo N
                        End If

                        ' If bytes 16 to 31 or bytes 8 to 15 of the buffer are all FF, the message
                        ' suggesting the chip has no UID is chosen. In mass mode that hint is kept
                        ' only while mMassNum is below 9.
                        If HexALL(tBuf, 16, 16) = "FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF" Or HexALL(tBuf, 8, 8) = "FFFFFFFFFFFFFFFF" Then
                            If Report2.MassMode Then
                                If mMassNum < 9 Then
                                    ReportError(AdNo, "ID错误", "检查器件错误[ERD0006]，" & tModeAdNoStr & "，器件UID数据不正确(" & HexALL(tBuf, 0, 20) & ")！该芯片可能没有UID，请不勾选[读取器件UID]...")
                                Else
                                    ReportError(AdNo, "ID错误", "检查器件错误[ERD0009]，" & tModeAdNoStr & "，器件UID数据不正确(" & HexALL(tBuf, 0, 20) & ")！")
                                End If
                            Else
                                ReportError(AdNo, "ID错误", "检查器件错误[ERD0007]，" & tModeAdNoStr & "，器件UID数据不正确(" & HexALL(tBuf, 0, 20) & ")！该芯片可能没有UID，请不勾选[读取器件UID]...")
                            End If
                        Else
                            ReportError(AdNo, "ID错误", "检查器件错误[ERD0008]，" & tModeAdNoStr & "，器件UID数据不正确(" & HexALL(tBuf, 0, 20) & ")！")
                        End If
                        '修改工作状态
                        Report2.Md = Report2.Md And (255 - tU)
                        ' The socket bit was just cleared, so its running report and the duplicate
                        ' check are skipped.
                        Continue For
                    End If

                    ' The UID is kept as hex text per socket for the report and for the duplicate
                    ' comparison with mCidOld.
                    mCid(AdNo) = HexALL(Uid, 0, Uid.Length)
                End If

N:
                ' The status text adds the preferred variant index (-1 when IdManuNor is not
                ' listed), the three register bytes, and the ECC state taken from bit &H10 of
                ' register byte 1.
                tModeAdNoStr = tModeAdNoStr & ", cM" & Array.IndexOf(tIdDevNandStr, mDev.IdManuNor).ToString
                tModeAdNoStr = tModeAdNoStr & ", Register=" & HexALL(mSpiReg, 8 * AdNo, 3)
                If mSpiReg(8 * AdNo + 1) And 16 Then
                    tModeAdNoStr = tModeAdNoStr & "(ECC-E On)"
                Else
                    tModeAdNoStr = tModeAdNoStr & "(ECC-E Off)"
                End If

                If mAppIni.CheckUid Then
                    tModeAdNoStr = tModeAdNoStr & ", UID=" & mCid(AdNo) & ", " & tUidSearchArray(tNum) & tNum2.ToString
                Else
                    tModeAdNoStr = tModeAdNoStr & ", UID=No-read"
                End If
                ReportRunning(AdNo, tModeAdNoStr)

                '检测重复 EDR-CID
                If mAppIni.CheckUid And mAppIni.StopByCid And Report2.MassMode AndAlso
                            ((Report2.RunByRetry And tU) > 0 Or Report2.RunByStart > 0 And (Report2.RunByStart And tU) = 0) = False Then
                    ' Reached only in mass mode with CheckUid and StopByCid set, and skipped for a
                    ' socket in RunByRetry, or for a socket outside RunByStart when RunByStart is
                    ' nonzero. A duplicate needs both values non-empty and equal; such a socket is
                    ' dropped and its bit is added to mMdErrorByCid.
                    If mCid(AdNo) <> "" And mCidOld(AdNo) <> "" And mCid(AdNo) = mCidOld(AdNo) Then
                        '修改工作状态
                        Report2.Md = Report2.Md And (255 - tU)
                        ReportError(AdNo, "ID错误", "检查器件错误[ERD011], 终止操作, 器件UID重复(" & mCidOld(AdNo) & ")！请查看是否重复烧录或者叠料...")
                        mMdErrorByCid = mMdErrorByCid Or tU
                    End If
                End If
            End If
        Next

        '返回状态
        If Report2.MassMode Or Report2.OperByUpMain = "CheckId" Then
            ' The summary is reported only in mass mode or for the CheckId operation, but the
            ' return value below is set in every case.
            If Report2.Md = 0 Then
                ReportError("检查失败", "检查器件失败[ERD0FF]")
            Else
                ReportSuccess("检查完成", "检查器件完成")
            End If
        End If
        ' True means at least one socket remained active, not that all of them passed.
        If Report2.Md = 0 Then
            CheckDevice = False
        Else
            CheckDevice = True
        End If
    End Function

    ''' <summary>
    ''' Each ID reader passes the socket bit 2^adno through op(35), sends &amp;HFF, pauses 1 ms,
    ''' sends &amp;H6 and then &amp;H9F, all inside op(10) 0-to-1 brackets. The readers differ only
    ''' in the extra op(24) byte and the read order. They always return True and leave the match
    ''' decision to CheckDevice.
    ''' </summary>
    Private Function SpiNandReadId_w9Fr00(adno As Integer, ByRef idm As String, ByRef idv As String) As Boolean
        NandDriver.op(10, 1)
        NandDriver.op(35, 2 ^ adno)
        NandDriver.op(10, 0)

        NandDriver.op(23, &HFF)

        NandDriver.op(10, 1)
        Thread.Sleep(1)
        NandDriver.op(10, 0)
        NandDriver.op(23, &H6)
        NandDriver.op(10, 1)
        NandDriver.op(10, 0)
        NandDriver.op(23, &H9F)

        ' The first byte read here is discarded. The MID is the second byte, and the next three
        ' bytes are joined into a six-character DID.
        NandDriver.Ip(22)
        idm = Hex00(NandDriver.Ip(22) And &HFF)
        idv = Hex00(NandDriver.Ip(22) And &HFF)
        idv = idv & Hex00(NandDriver.Ip(22) And &HFF)
        idv = idv & Hex00(NandDriver.Ip(22) And &HFF)

        NandDriver.op(10, 1)
        Return True
    End Function

    ''' <summary>
    ''' Sends op(24, 0) after &amp;H9F and reads the MID first, with no discarded byte.
    ''' </summary>
    Private Function SpiNandReadId_w9Fw00(adno As Integer, ByRef idm As String, ByRef idv As String) As Boolean
        NandDriver.op(10, 1)
        NandDriver.op(35, 2 ^ adno)
        NandDriver.op(10, 0)

        NandDriver.op(23, &HFF)

        NandDriver.op(10, 1)
        Thread.Sleep(1)
        NandDriver.op(10, 0)
        NandDriver.op(23, &H6)
        NandDriver.op(10, 1)
        NandDriver.op(10, 0)
        NandDriver.op(23, &H9F)
        NandDriver.op(24, &H0)

        idm = Hex00(NandDriver.Ip(22) And &HFF)
        idv = Hex00(NandDriver.Ip(22) And &HFF)
        idv = idv & Hex00(NandDriver.Ip(22) And &HFF)
        idv = idv & Hex00(NandDriver.Ip(22) And &HFF)

        NandDriver.op(10, 1)
        Return True
    End Function

    ''' <summary>
    ''' Sends op(24, 1). The first byte returned goes to the DID and the second to the MID, followed
    ''' by two more DID bytes.
    ''' </summary>
    Private Function SpiNandReadId_w9Fw01(adno As Integer, ByRef idm As String, ByRef idv As String) As Boolean
        NandDriver.op(10, 1)
        NandDriver.op(35, 2 ^ adno)
        NandDriver.op(10, 0)

        NandDriver.op(23, &HFF)

        NandDriver.op(10, 1)
        Thread.Sleep(1)
        NandDriver.op(10, 0)
        NandDriver.op(23, &H6)
        NandDriver.op(10, 1)
        NandDriver.op(10, 0)
        NandDriver.op(23, &H9F)
        NandDriver.op(24, &H1)

        idv = Hex00(NandDriver.Ip(22) And &HFF) '注意顺序
        idm = Hex00(NandDriver.Ip(22) And &HFF)
        idv = idv & Hex00(NandDriver.Ip(22) And &HFF)
        idv = idv & Hex00(NandDriver.Ip(22) And &HFF)
        NandDriver.op(10, 1)
        Return True
    End Function

    ''' <summary>
    ''' Same order as w9Fw01, but one leading byte is read and discarded first.
    ''' </summary>
    Private Function SpiNandReadId_w9Fw01r00(adno As Integer, ByRef idm As String, ByRef idv As String) As Boolean
        NandDriver.op(10, 1)
        NandDriver.op(35, 2 ^ adno)
        NandDriver.op(10, 0)

        NandDriver.op(23, &HFF)

        NandDriver.op(10, 1)
        Thread.Sleep(1)
        NandDriver.op(10, 0)
        NandDriver.op(23, &H6)
        NandDriver.op(10, 1)
        NandDriver.op(10, 0)
        NandDriver.op(23, &H9F)
        NandDriver.op(24, &H1)

        NandDriver.Ip(22)
        idv = Hex00(NandDriver.Ip(22) And &HFF)
        idm = Hex00(NandDriver.Ip(22) And &HFF)
        idv = idv & Hex00(NandDriver.Ip(22) And &HFF)
        idv = idv & Hex00(NandDriver.Ip(22) And &HFF)

        NandDriver.op(10, 1)
        Return True
    End Function

    ''' <summary>
    ''' Reads three bytes into srd(0) to srd(2), each in its own group of &amp;HF followed by
    ''' &amp;HA0, &amp;HB0 or &amp;HC0. The caller must pass at least 3 elements. Always returns
    ''' True.
    ''' </summary>
    Private Function SpiNandReadRegister(adNo As Integer, ByRef srd() As Byte) As Boolean
        NandDriver.op(10, 1)
        NandDriver.op(35, 2 ^ adNo)
        NandDriver.op(10, 0)

        NandDriver.op(23, &HFF)

        NandDriver.op(10, 1)
        Thread.Sleep(1)
        '开始读
        NandDriver.op(10, 0)
        NandDriver.op(23, &HF)
        NandDriver.op(23, &HA0)
        srd(0) = NandDriver.Ip(22) And &HFF

        NandDriver.op(10, 1)
        NandDriver.op(10, 0)
        NandDriver.op(23, &HF)
        NandDriver.op(23, &HB0)
        srd(1) = NandDriver.Ip(22) And &HFF

        NandDriver.op(10, 1)
        NandDriver.op(10, 0)
        NandDriver.op(23, &HF)
        NandDriver.op(23, &HC0)
        srd(2) = NandDriver.Ip(22) And &HFF
        NandDriver.op(10, 1)
        Return True
    End Function

    ''' <summary>
    ''' Polls the device, reads one 512-byte block into buf, and returns True when a UID record is
    ''' found in it. The poll writes &amp;H40 Or register byte 1 from mSpiReg, so this socket's slot
    ''' must already have been filled by CheckDevice.
    ''' </summary>
    Private Function clsSpi_ReadUid_ReadOptPage(ByVal adNo As Integer, ByRef uid() As Byte, ByRef buf() As Byte) As Boolean
        NandDriver.op(10, 1)
        NandDriver.op(35, 2 ^ adNo)
        NandDriver.op(10, 0)

        NandDriver.op(23, &HFF)

        NandDriver.op(10, 1)
        Thread.Sleep(1)
        '开始读
        NandDriver.op(10, 0)
        NandDriver.op(23, &H6)

        NandDriver.op(10, 1)

        Dim tTick As Integer = My.Computer.Clock.TickCount
        Dim byteTmp As Byte

        ' Loops until the value read back has bit &H40 set or 2000 ms of TickCount have passed,
        ' sleeping 10 ms per round. Reaching the time limit does not fail the call; the read still
        ' follows.
        Do
            NandDriver.op(10, 0)
            NandDriver.op(23, &H1F)
            NandDriver.op(23, &HB0)
            NandDriver.op(24, &H40 Or mSpiReg(8 * adNo + 1))
            NandDriver.op(10, 1)
            NandDriver.op(10, 0)
            NandDriver.op(23, &HF)
            NandDriver.op(23, &HB0)
            byteTmp = NandDriver.Ip(22) And &HFF
            NandDriver.op(10, 1)

            If (byteTmp And &H40) > 0 Then
                ReportAlarmSdk("Read B0=" & Hex00(byteTmp))
                Exit Do
            End If

            Thread.Sleep(10)
            If My.Computer.Clock.TickCount - tTick > 2000 Then Exit Do
        Loop Until False

        Dim tLen As Integer
        tLen = 512
        ReDim buf(tLen - 1)
        ' ReadNand fills buf with 512 bytes, using the single-socket mask and Report2.Rmd.
        NandDriver.ReadNand(buf, 0, tLen, tLen, 2 ^ adNo, Report2.Rmd)
        ReDim Preserve buf(tLen - 1)

        NandDriver.op(10, 0)
        NandDriver.op(23, &HFF)
        NandDriver.op(10, 1)
        Thread.Sleep(1)

        ' Logs the first and last 32 bytes; the buffer length is printed in decimal on the first
        ' line and in hex on the second.
        ReportAlarmSdk("#" & (adNo + 1).ToString & " Readed Otp Uid: " & HexALL(buf, 0, 32) & " 000-031 <" & buf.Length)
        ReportAlarmSdk("#" & (adNo + 1).ToString & " Readed Otp Uid: " & HexALL(buf, 480, 32) & " 480-511 <" & Hex(buf.Length))

        ReDim uid(15)
        Dim uid1(15) As Byte
        Dim uidNum As Integer, uidIndex As Integer

        ' &H1F \ 2 is 15, so 16 records of 32 bytes cover the whole buffer. A record is valid when
        ' its second 16 bytes are the bitwise complement of the first 16; for example, 3C paired
        ' with C3 XORs to FF.
        For uidNum = 0 To &H1F \ 2
            Array.Copy(buf, uidNum * 32, uid, 0, 16)
            Array.Copy(buf, uidNum * 32 + 16, uid1, 0, 16)

            For uidIndex = 0 To 15
                If (uid(uidIndex) Xor uid1(uidIndex)) <> &HFF Then
                    Exit For
                End If
            Next
            ' uidIndex reaches 16 only when all 16 byte pairs matched, and the first such record
            ' stays in uid.
            If uidIndex = 16 Then
                Exit For
            End If
        Next
        ' A full loop with no match leaves uidNum at 16, so False means no record matched, and uid
        ' then holds the first half of the last record.
        If uidNum = 16 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Uses the same poll and UID search as the page reader, but reads the data through its own
    ''' steps: an &amp;H13 command group, a logged status read, then an &amp;HB command with three
    ''' zero bytes, after which 512 bytes are pulled one at a time.
    ''' </summary>
    Private Function clsSpi_ReadUid_ReadOtpCache(ByVal adNo As Integer, ByRef uid() As Byte, ByRef buf() As Byte) As Boolean 'CID
        NandDriver.op(10, 1)
        NandDriver.op(35, 2 ^ adNo)
        NandDriver.op(10, 0)

        NandDriver.op(23, &HFF)
        NandDriver.op(10, 1)
        Thread.Sleep(1)

        '开始读
        NandDriver.op(10, 0)
        NandDriver.op(23, &H6)
        NandDriver.op(10, 1)

        Dim tTick As Integer = My.Computer.Clock.TickCount
        Dim byteTmp As Byte

        Do
            NandDriver.op(10, 0)
            NandDriver.op(23, &H1F)
            NandDriver.op(23, &HB0)
            NandDriver.op(24, &H40 Or mSpiReg(8 * adNo + 1))
            NandDriver.op(10, 1)
            ' This variant also waits 1 ms between the write and the read-back.
            Thread.Sleep(1)
            NandDriver.op(10, 0)
            NandDriver.op(23, &HF)
            NandDriver.op(23, &HB0)
            byteTmp = NandDriver.Ip(22) And &HFF
            NandDriver.op(10, 1)

            If (byteTmp And &H40) > 0 Then
                ReportAlarmSdk("Read B0=" & Hex00(byteTmp))
                Exit Do
            End If

            Thread.Sleep(10)
            If My.Computer.Clock.TickCount - tTick > 2000 Then Exit Do
        Loop Until False

        NandDriver.op(10, 0)
        NandDriver.op(23, &H13)
        NandDriver.op(23, &H0)
        NandDriver.op(23, &H0)
        NandDriver.op(23, &H6)
        NandDriver.op(10, 1)
        Thread.Sleep(1)

        NandDriver.op(10, 0)
        NandDriver.op(23, &HF)
        NandDriver.op(23, &HB0)
        ' This status byte is only logged and never tested.
        byteTmp = NandDriver.Ip(22) And &HFF
        NandDriver.op(10, 1)
        ReportAlarmSdk("Read B0=" & Hex00(byteTmp))

        Dim tLen As Integer, i As Integer
        tLen = 512
        ReDim buf(tLen - 1)

        NandDriver.op(10, 0)
        NandDriver.op(23, &HB)
        NandDriver.op(23, &H0)
        NandDriver.op(23, &H0)
        NandDriver.op(23, &H0)

        ' All 512 bytes are read with one Ip(22) call each, inside a single op(10) 0-to-1 bracket.
        For i = 0 To 511
            buf(i) = NandDriver.Ip(22) And &HFF
        Next
        NandDriver.op(10, 1)

        NandDriver.op(10, 0)
        NandDriver.op(23, &HFF)
        NandDriver.op(10, 1)
        Thread.Sleep(1)

        ReportAlarmSdk("#" & (adNo + 1).ToString & " Read 0B Otp Uid: " & HexALL(buf, 0, 32) & " 000-031 <" & buf.Length)
        ReportAlarmSdk("#" & (adNo + 1).ToString & " Read 0B Otp Uid: " & HexALL(buf, 480, 32) & " 480-511 <" & Hex(buf.Length))

        ReDim uid(15)
        Dim uid1(15) As Byte
        Dim uidNum As Integer, uidIndex As Integer
        ' buf already holds 512 bytes at this point, so this resize leaves its length and contents
        ' as they are.
        ReDim Preserve buf(tLen - 1)

        ' Same 16-record complement search as in the page reader.
        For uidNum = 0 To &H1F \ 2
            Array.Copy(buf, uidNum * 32, uid, 0, 16)
            Array.Copy(buf, uidNum * 32 + 16, uid1, 0, 16)

            For uidIndex = 0 To 15
                If (uid(uidIndex) Xor uid1(uidIndex)) <> &HFF Then
                    Exit For
                End If
            Next
            If uidIndex = 16 Then
                Exit For
            End If
        Next
        If uidNum = 16 Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
