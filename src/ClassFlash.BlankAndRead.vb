Option Strict Off
Option Explicit On
Imports System.IO
Imports UP2013Module

Partial Friend Class ClassFlash

    ''' <summary>
    ''' Blank-checks blocks blockStart to blockEnd, both inclusive, on the sockets in the smd
    ''' bitmask (bit m is socket m). rmd starts as Report2.Md and loses the bit of every socket that
    ''' has a non-blank block. blockErr must hold at least Md entries. Returns False on cancel or
    ''' driver failure.
    ''' </summary>
    Private Function BlankBlockRange(blockStart As Integer, blockEnd As Integer, smd As Integer, ByRef rmd As Integer, ByRef blockErr() As String) As Boolean
        ' The timeout grows with the pulse and the block size. Example: pulse 100 and block 131072
        ' give 13107200 \ 20000 + 3000 = 3655.
        Dim timeout As Integer = mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000
        Dim res As ModuleDLL.gRes = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, timeout)
        NandDriver.SetMd(Report2.Md)
        If UCase(mDev.types) = "NAND" Then res = NandDriver.SelectCeNand(0)
        Dim m As Integer, mdi As Integer, mdError As Integer, i As Integer, ii As Integer
        Dim ub As Integer, ub2 As Integer, dpb As Integer, bcpb As Integer
        Dim ba(mDev.Md - 1) As Long
        Dim addr(mDev.Md - 1) As Long
        Dim blocktemp(0) As String
        Dim blocksBlankOk(mDev.Md - 1) As ArrayList, blocksBlankErr(mDev.Md - 1) As ArrayList
        For m = 0 To mDev.Md - 1
            blocksBlankOk(m) = New ArrayList
            blocksBlankErr(m) = New ArrayList
        Next
        Dim swByte As Integer, swBit As Integer
        swByte = mAppIni.SwByte : swBit = mAppIni.SwBit
        If mAppIni.StopBySwapBits = True Then swBit = 0
        i = 0
        bcpb = mDev.BwNand(i)
        ub = mDev.SizeNandMain(i)
        ub2 = mDev.SizeNandSpare(0)
        dpb = mDev.SizeNandPage(i)
        ' From here on, ub is the block size, so blk * ub is the block's start byte.
        ub = mDev.SizeNandBlock(i)
        ii = mDev.SizeNandBlockSum(i)
        For m = 0 To mDev.Md - 1
            blockErr(m) = ""
            ba(m) = 0 : addr(m) = 0
        Next
        rmd = Report2.Md
        For blk As Integer = blockStart To blockEnd
            mdi = smd
            For m = 0 To mDev.Md - 1
                mdError = Math.Pow(2, m)
                If (mdi And mdError) Then
                    ' A bad block takes the socket out of this block's check only. The block is
                    ' counted as passed, so bad blocks never make a chip non-blank.
                    If BadBlockTable(m * ii + blk) = 0 Then
                        ba(m) = blk
                        addr(m) = CLng(blk) * ub
                    Else
                        ' 255 - bit clears one socket bit, which assumes at most 8 sockets.
                        mdi = mdi And (255 - mdError)
                        blocksBlankOk(m).Add(Hex(blk))
                        ReportAlarm(m, Lang("跳过坏块 ", "Skip bad blocl ") & blk & "(" & Hex(blk) & "h).", False)
                    End If
                End If
            Next
            If mdi > 0 Then
                ' On return, a set bit in Report2.Rmd means that socket read blank for this block.
                res = NandDriver.BlankNand(addr, ub, dpb, mdi, Report2.Rmd, swBit, swByte)
                If isCancel(res, "ECM039") Then BlankBlockRange = False : Exit Function
                If res <> ModuleDLL.gRes.Done Then
                    ' A driver failure drops every socket, not just one.
                    Report2.Md = 0
                    ' The address is given in device words. Example: block 2 of 131072 bytes on a
                    ' x16 bus gives 262144 \ 2 = 20000h.
                    ReportError(Lang("查空错误", "Blank-check Failed"), Lang("查空器件失败", "Blank-check device failed") & "(EBC005), Block " & blk.ToString & "(" & Hex(blk) & "h), Address " & Hex(CLng(blk) * ub \ (bcpb \ 8)) & "h(x" & bcpb.ToString & ").")
                    BlankBlockRange = False : Exit Function
                End If
                For m = 0 To mDev.Md - 1
                    mdError = CInt(2 ^ m)
                    If Not ((mdi And mdError) = 0 Or (Report2.Rmd And mdError) > 0) Then
                        rmd = rmd And (255 - mdError)
                        blocksBlankErr(m).Add(Hex(blk))
                        ' Only the first three non-blank blocks of a socket are listed in the
                        ' message.
                        If blocksBlankErr(m).Count <= 3 Then blockErr(m) &= blk.ToString & ","
                    End If
                Next
            End If
        Next
        '提示哪个槽不是空片
        For m = 0 To mDev.Md - 1
            mdError = Math.Pow(2, m)
            ' Replaces the trailing comma with "...". For example, "3,7,12," becomes "3,7,12...".
            ' The "..." is added even when fewer than three blocks are listed.
            If blockErr(m) <> "" Then blockErr(m) = Left(blockErr(m), blockErr(m).Length - 1) & "..."
        Next
        BlankBlockRange = True
    End Function

    ''' <summary>
    ''' Checks only blocks 0 to 30. It then either erases the non-blank sockets or fails them,
    ''' depending on BlankErase and retry state.
    ''' </summary>
    Private Function BlankNandBlock0() As Boolean
        ReportStart(Lang("正在查空", "Blank check"), Lang("正在查空器件", "Blank-check device") & CalcAdNo(Report2.Md, False) & " ...")
        Dim blkerr(mDev.Md - 1) As String
        Dim m As Integer, mdError As Integer
        Dim rmd As Integer
        Dim res As Boolean = BlankBlockRange(0, 30, Report2.Md, rmd, blkerr)
        If res = False Then
            If mCancel = False Then
                ReportError(Lang("查空失败", "Blank-check Failed"), Lang("查空器件失败", "Blank-check device failed") & "(EBC001)")
            End If
            Report2.Md = 0
            BlankNandBlock0 = False : Exit Function
        End If
        If rmd <> Report2.Md Then
            If mAppIni.BlankErase Then '自动擦除非空
                ' rmd is a subset of Md, so Md And rmd are the blank sockets and Md Xor rmd are
                ' the non-blank ones. Example: Md 0111 and rmd 0101 erase socket 0010, then 0101
                ' is ORed back.
                Dim md_Done As Integer = Report2.Md And rmd
                Report2.Md = Report2.Md Xor rmd
                If Report2.Md > 0 Then
                    res = EraseNand(Not mAppIni.CheckBadBlock, True)
                End If
                Report2.Md = Report2.Md Or md_Done
            Else
                Dim md_Err = 0 '记录一个外部切断的
                For m = 0 To mDev.Md - 1
                    mdError = CInt(2 ^ m)
                    ' Sockets that are being retried are not failed here. They are erased in the
                    ' retry branch below.
                    If (Report2.RunByRetry And mdError) > 0 Then GoTo lblNext
                    If (Report2.Md And mdError) = 0 Then GoTo lblNext
                    If (rmd And mdError) > 0 Then GoTo lblNext
                    ReportError(m, Lang("查空错误", "Blank-check Error"), Lang("查空器件错误", "Blank-check device error") & "(EBC002), Block " & blkerr(m) & "！请查看是否重复烧录或者叠料...")
                    md_Err = md_Err Or mdError
                    mMdErrorByBlank = mMdErrorByBlank Or mdError '记录一个外部切断的
lblNext:
                Next
                ' md_Err is a subset of Md, so Xor removes exactly the failed sockets.
                Report2.Md = Report2.Md Xor md_Err
                If Report2.RunByRetry > 0 Then
                    Dim md_Done As Integer = (Report2.Md Xor Report2.RunByRetry) And rmd
                    ' These are the retry sockets that read blank. They skip the erase and are
                    ' restored afterwards.
                    Dim md_RetryErr As Integer = Report2.RunByRetry And rmd
                    ' Keeps only the retry sockets that read non-blank, so only they are erased.
                    Report2.Md = Report2.Md And (Report2.RunByRetry Xor md_RetryErr)
                    If Report2.Md > 0 Then
                        res = EraseNand(Not mAppIni.CheckBadBlock, True)
                    End If
                    Report2.Md = Report2.Md Or md_RetryErr Or md_Done
                End If
            End If
            ' Every socket was dropped or failed.
            If Report2.Md = 0 Then
                ReportError(Lang("查空失败", "Blank-check Failed"), Lang("查空器件失败", "Blank-check device failed") & "(EBC008)")
                BlankNandBlock0 = False : Exit Function
            Else
                ReportSuccess(Lang("查空成功", "Blank check success"), Lang("查空器件完成", "Blank check device success."))
                BlankNandBlock0 = True : Exit Function
            End If
        End If
        ' Reached only when every socket read blank.
        BlankNandBlock0 = res
    End Function

    ''' <summary>
    ''' Blank-checks every block of the chip, one block index per pass, across all selected sockets.
    ''' </summary>
    Private Function BlankNand() As Boolean
        ReportStart(Lang("正在查空", "Blank check"), Lang("正在查空整片器件", "Blank-check device") & CalcAdNo(Report2.Md, False) & " ....")
        Dim timeout As Integer = mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000
        Dim res As ModuleDLL.gRes = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, timeout)
        res = NandDriver.SetMd(Report2.Md)
        If UCase(mDev.types) = "NAND" Then res = NandDriver.SelectCeNand(0)
        Dim m As Integer, mdi As Integer, mdError As Integer, i As Integer, ii As Integer
        Dim ub As Integer, ub2 As Integer, dpb As Integer, bcpb As Integer
        Dim ba(mDev.Md - 1) As Long
        Dim addr(mDev.Md - 1) As Long
        Dim blocktemp(0) As String
        Dim blocksBad(mDev.Md - 1) As ArrayList, blocksChecked As New ArrayList
        For m = 0 To mDev.Md - 1
            blocksBad(m) = New ArrayList
        Next
        i = 0
        bcpb = mDev.BwNand(i)
        ub = mDev.SizeNandMain(i)
        ub2 = mDev.SizeNandSpare(i)
        dpb = mDev.SizeNandPage(i)
        ub = mDev.SizeNandBlock(i)
        ii = mDev.SizeNandBlockSum(i)
        Dim bgStart As Integer = 0, prog As Integer
        Dim blockStep As Integer = 0
        Dim blk As Long = 0
        For m = 0 To mDev.Md - 1
            ba(m) = blockStep
            addr(m) = CLng(blockStep) * ub
        Next
        Dim strBadSkiped As String = "", strBadSkipedByPartition As String = ""
        Dim blockCurrent As Integer
        Dim proc As Integer
        Try
            Do
                ' Progress is a percentage rounded to an Integer. Example: block 1023 of 2048
                ' gives 49.95, which rounds to 50. Report() is called only when this value
                ' changes.
                prog = blk * 100 / ii
                If bgStart <> prog Then bgStart = prog : Report2.Prog = prog : Report()
                mdi = Report2.Md
                For m = 0 To mDev.Md - 1
                    mdError = CInt(2 ^ m)
                    If (mdi And mdError) Then
                        If BadBlockTable(m * ii + blk) = 0 Then
                            ba(m) = blk
                            addr(m) = blk * ub
                        Else
                            blockCurrent = blk
                            blocksBad(m).Add(Hex(blockCurrent))
                            If Report2.MassMode Then
                                SaveLogSite(Report2.AppId, "#" & (m + 1).ToString & ": " & Lang("跳过坏块, 在块 ", "Skip bad block ") & blockCurrent & "(" & Hex(blockCurrent) & "h/0x" & Hex(blockCurrent * mDev.SizeNandBlock(i)) & ").")
                            Else
                                SaveLogNormal("#" & (m + 1).ToString & ": " & Lang("跳过坏块, 在块 ", "Skip bad block ") & blockCurrent & "(" & Hex(blockCurrent) & "h/0x" & Hex(blockCurrent * mDev.SizeNandBlock(i)) & ").")
                            End If
                            ' The alarm fires once, when the third bad block of a socket is found,
                            ' and shows the first three.
                            If blocksBad(m).Count = 3 Then ReportAlarm(m, Lang("跳过坏块, 在块 ", "Skip bad block ") & blocksBad(m)(0).ToString & "h," & blocksBad(m)(1).ToString & "h," & blocksBad(m)(2).ToString & "h...", False)
                            mdi = mdi And (255 - mdError)
                        End If
                    End If
                Next
                If mdi > 0 Then
                    Dim swBit As Integer = mAppIni.SwBit : If mAppIni.StopBySwapBits Then swBit = 0
                    res = NandDriver.BlankNand(addr, ub, dpb, mdi, Report2.Rmd, swBit, mAppIni.SwByte)
                    If isCancel(res, "ECM019") Then BlankNand = False : Exit Function
                    If res <> ModuleDLL.gRes.Done Then
                        Report2.Md = 0
                        ReportError(Lang("查空失败", "Blank-check Failed"), Lang("查空器件失败", "Blank-check device failed") & "(EBC005), Buffer block " & blk.ToString & "(" & Hex(blk) & "h), Address " & Hex((blk) * ub \ (bcpb \ 8)) & "h(x" & bcpb.ToString & ").")
                        BlankNand = False : Exit Function
                    End If
                    For m = 0 To mDev.Md - 1
                        mdError = CInt(2 ^ m)
                        If (mdi And mdError) Then
                            ' A cleared Rmd bit means the socket is not blank. That socket alone
                            ' is dropped, and the check goes on for the others until none are
                            ' left.
                            If (Report2.Rmd And mdError) <= 0 Then
                                Report2.Md = Report2.Md And (255 - mdError)
                                ReportError(m, Lang("查空错误", "Blank-check Error"), Lang("查空器件错误", "Blank-check device error") & "(EBC006), Block " & ba(m).ToString & "(" & Hex(ba(m)) & "h)")
                                If Report2.Md = 0 Then
                                    Report2.Md = 0
                                    ReportError(Lang("查空失败", "Blank-check Failed"), Lang("查空器件失败", "Blank-check device failed") & "(EBC007)")
                                    BlankNand = False : Exit Function
                                End If
                            End If
                        End If
                    Next
                End If
                proc = proc + 1
                ' proc and blk both stop the loop after ii passes, so each block index is visited
                ' once.
                If proc = ii Then Exit Do
                blk = blk + 1
                If blk = ii Then
                    Exit Do
                End If
            Loop
            For m = 0 To mDev.Md - 1
                If Report2.Md And Math.Pow(2, m) Then
                    If blocksBad(m) Is Nothing Then GoTo lblSkipBad
                    If blocksBad(m).Count > 0 Then
                        ReDim blocktemp(blocksBad(m).Count - 1)
                        For blockCurrent = 0 To blocksBad(m).Count - 1 : blocktemp(blockCurrent) = blocksBad(m)(blockCurrent).ToString & "h" : Next
                        ' The list shows BadBlockMaxCound entries, then "...", then the last bad
                        ' block. Example: with a limit of 2, 5h,9h,Ch,20h shows "5h,9h...20h."
                        If blocksBad(m).Count > mAppIni.BadBlockMaxCound Then
                            strBadSkiped = String.Join(",", blocktemp, 0, mAppIni.BadBlockMaxCound) & "..." & blocksBad(m)(blocksBad(m).Count - 1).ToString & "h."
                        Else
                            strBadSkiped = String.Join(",", blocktemp) & "."
                        End If
                        If mAppIni.SkipBadBlockMode = gBadBlockMode.Hardcopy Then
                            strBadSkipedByPartition = Lang("忽略芯片坏块数目共 ", "Ignore chip bad block total ")
                        Else
                            strBadSkipedByPartition = Lang("跳过芯片坏块数目共 ", "Skip chip bad block total ")
                        End If
                        ReportAlarm(m, strBadSkipedByPartition & blocksBad(m).Count.ToString & ": " & strBadSkiped, False)
                    End If
                End If
lblSkipBad:
            Next
            ReportSuccess(Lang("查空成功", "Blank check success"), Lang("查空整片器件成功", "Blank check device success."))
            BlankNand = True
        Catch ex As Exception
            ' Any exception drops all sockets and logs the full exception text.
            Report2.Md = 0
            ReportAlarm(ex.ToString, False)
            ReportError(Lang("查空错误", "Blank-check Error"), Lang("查空器件错误", "Blank-check device error") & "(EBC0FF)!")
            BlankNand = False
        End Try

    End Function


    ''' <summary>
    ''' Marks blocks in blkChecked. "" and "NONE" clear all, "ALL" sets all. Otherwise the input is
    ''' comma-separated decimal numbers or "a-b" ranges; for example, "3,10-12" sets 3, 10, 11 and
    ''' 12.
    ''' </summary>
    Friend Function DecodeBlockToArray(blkStr As String, ByRef blkChecked() As Byte) As Boolean
        Try
            Dim i As Integer, ii As Integer
            If blkStr = "" Or blkStr = "NONE" Then
                For i = 0 To UBound(blkChecked) : blkChecked(i) = 0 : Next
            ElseIf blkStr = "ALL" Then
                For i = 0 To UBound(blkChecked) : blkChecked(i) = 1 : Next
            Else
                ' The array is cleared first, so after a failing token only the entries before it
                ' stay set.
                For i = 0 To UBound(blkChecked) : blkChecked(i) = 0 : Next
                If blkStr <> "" Then
                    Dim vatArr() As String = Split(blkStr, ",")
                    For i = 0 To vatArr.Length - 1
                        If vatArr(i).Trim <> "" Then
                            If InStr(vatArr(i), "-") > 0 Then
                                Dim vatArrS() As String = Split(vatArr(i), "-")
                                ' A token with an empty start, such as "-5", is ignored.
                                If vatArrS(0).Trim <> "" Then
                                    ' "a-" sets block a only. A reversed range "9-4" also sets
                                    ' only 9. Parts after a second "-" are ignored.
                                    If vatArrS(1).Trim = "" Then
                                        blkChecked(vatArrS(0).Trim) = 1
                                    ElseIf CInt(vatArrS(0).Trim) > CInt(vatArrS(1).Trim) Then
                                        blkChecked(vatArrS(0).Trim) = 1
                                    Else
                                        For ii = vatArrS(0).Trim To vatArrS(1).Trim
                                            blkChecked(ii) = 1
                                        Next
                                    End If
                                End If
                            Else
                                blkChecked(vatArr(i).Trim) = 1
                            End If
                        End If
                    Next
                End If
            End If
            DecodeBlockToArray = True
        Catch ex As Exception
            Report2.Md = 0
            MsgBox(ex.ToString)
            DecodeBlockToArray = False
        End Try
    End Function



    ''' <summary>
    ''' Reads socket AdNoOnce (1-based) partition by partition into Buffer0.buf. Bad blocks are
    ''' skipped, so good blocks are packed one after another from each partition's buffer offset.
    ''' </summary>
    Private Function ReadNandSkipBadBlock() As Boolean
        Dim prog As Integer
        If mAppIni.SkipBadBlockMode = gBadBlockMode.Skip Then
            ReportStart("正在读取", "正在读取器件(跳过坏块) #" & mAppIni.AdNoOnce.ToString & " ...")
        ElseIf mAppIni.SkipBadBlockMode = gBadBlockMode.Partition Then
            ReportStart("正在读取", "正在读取器件(按分区表跳过坏块) #" & mAppIni.AdNoOnce.ToString & " ...")
        End If
        Dim srcAddr(0) As Long, dstAddr(0) As Long, lenByte(0) As Long, lenByte2(0) As Long, blockWrited(0) As Long
        Dim addr As Long = 0, src As Long = 0
        Dim blocksBad As New ArrayList
        Dim strbad(0) As String, strBadSkip As String
        Dim blk As Long, ii As Integer
        Dim opi As Integer
        Dim ub As Integer
        Dim mdBad As Integer, mdMax As Integer

        Dim mdError As Integer = CInt(2 ^ (mAppIni.AdNoOnce - 1))
        Dim timeout As Integer = mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000
        Dim res As ModuleDLL.gRes = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, timeout)
        res = NandDriver.SetMd(mdError)
        If UCase(mDev.types) = "NAND" Then res = NandDriver.SelectCeNand(0)

        opi = 0

        ' Here ub is the bus width in bits, not a size.
        ub = mDev.BwNand(opi)
        Dim bcpb As Integer = mDev.SizeNandMain(opi)
        Dim bcsb As Integer = mDev.SizeNandSpare(0)
        Dim dpb As Integer = mDev.SizeNandPage(opi)
        Dim bpd As Integer = mDev.SizeNandBlock(opi)
        Dim db As Integer = mDev.SizeNandBlockSum(opi)

        Dim bgStart As Integer = 0
        Dim i As Integer, ba As Integer, block As Integer
        Dim blockCountPartion As Long
        Dim blockBadCountPartion As Integer
        Dim blockCountCurrent As Integer
        Dim blockBadCountCurrent As Integer
        ' OpenOrCreate keeps an existing file's length, so bytes not written in this run keep
        ' their earlier content.
        Dim buffer0 As New FileStream(mOpt.BufferPath & "\Buffer0.buf", FileMode.OpenOrCreate, FileAccess.Write)
        ' Integers left over beyond a multiple of six are ignored.
        For i = 0 To mPart.Length \ 6 - 1
            ba = mPart(0 + 6 * i)
            block = mPart(1 + 6 * i)
            mdMax = mPart(2 + 6 * i)
            mdBad = mPart(3 + 6 * i)
            blockBadCountPartion = mPart(4 + 6 * i)
            blockCountPartion = mPart(5 + 6 * i)
            blockCountCurrent = 0
            blockBadCountCurrent = 0
            blk = ba
            Do
                prog = blockCountPartion * 100 / db
                If bgStart <> prog Then bgStart = prog : Report2.Prog = prog : Report()
                ' Moves forward to the next good block. Bad ones are reported one by one up to
                ' five, then once with "...", and all of them are collected for the summary.
                For ii = blk To block
                    If BadBlockTable((mAppIni.AdNoOnce - 1) * db + ii) = 0 Then
                        blk = ii
                        addr = CLng(ii) * bpd
                        Exit For
                    Else
                        If blocksBad.Count < 5 Then
                            ReportAlarm(mAppIni.AdNoOnce - 1, "跳过坏块, 在块 " & ii & "(" & Hex(ii) & "h).", False)
                        ElseIf blocksBad.Count = 5 Then
                            ReportAlarm(mAppIni.AdNoOnce - 1, "跳过坏块 ...", False)
                        End If
                        blocksBad.Add(ii.ToString)
                        blockBadCountCurrent = blockBadCountCurrent + 1
                        ' Going over the partition's bad-block limit marks the overall result as
                        ' failed, but reading continues.
                        If blockBadCountCurrent > blockBadCountPartion Then
                            Report2.Info = "坏块在分区已超限! Partition #" & AddPre00((i + 1).ToString) & " block " & ii.ToString & "(" & Hex(ii) & "h) [" & blockBadCountCurrent.ToString & " > " & blockBadCountPartion.ToString & "]."
                            Report2.ResAll = ModuleDLL.gRes.Fail : Report()
                        End If
                        ' The partition ends on a bad block, so there is nothing more to read in
                        ' it.
                        If ii = block Then GoTo lblDone
                    End If

                Next

                ' The buffer offset advances only for blocks actually read, which packs the good
                ' blocks together.
                src = blockCountPartion * bpd
                res = NandDriver.ReadNand(buffer0, src, addr, bpd, dpb, mdError, Report2.Rmd)
                If isCancel(res, "ECM020") Then
                    ' The stream is closed on each exit path before returning.
                    buffer0.Close()
                    Report2.Md = 0
                    ' The address is shown in device words. Example: 40000h on a x16 bus shows as
                    ' 20000h.
                    ReportError("读取失败", "读取器件中断(ERA13), 在块 " & ii.ToString & "(" & Hex(ii) & "h), 地址 " & Hex(addr \ (ub \ 8)) & "h(x" & ub & ").")
                    ReadNandSkipBadBlock = False : Exit Function
                Else
                    If res <> ModuleDLL.gRes.Done Then
                        buffer0.Close()
                        Report2.Md = 0
                        ReportError("读取失败", "读取器件失败(ERA014), 在块 " & ii.ToString & "(" & Hex(ii) & "h), 地址 " & Hex(addr \ (ub \ 8)) & "h(x" & ub & ").")
                        ReadNandSkipBadBlock = False : Exit Function
                    End If
                End If

                blockCountCurrent = blockCountCurrent + 1
                ' Stops once the partition's block quota is read or its end block is reached,
                ' whichever comes first.
                If blockCountCurrent = mdMax OrElse blk = block Then Exit Do
                blockCountPartion = blockCountPartion + 1
                blk = blk + 1
            Loop
lblDone:
        Next
        buffer0.Close()
        If blocksBad.Count > 0 Then
            strbad = blocksBad.ToArray(GetType(String))
            ' Block numbers are decimal. Only BadBlockMaxCound of them are listed, followed by
            ' "...".
            If blocksBad.Count > mAppIni.BadBlockMaxCound Then
                strBadSkip = String.Join(",", strbad, 0, mAppIni.BadBlockMaxCound) & "..."
            Else
                strBadSkip = String.Join(",", strbad) & "."
            End If
            ReportAlarm("跳过坏块共 " & blocksBad.Count.ToString & " 个, 在块(Dec): " & strBadSkip, False)
        End If
        ReportSuccess("读取成功", "读取器件成功")
        ReadNandSkipBadBlock = True
    End Function


End Class
