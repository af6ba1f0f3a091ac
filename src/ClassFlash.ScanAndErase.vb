' Detects NAND bad blocks on up to eight adapters and erases the devices, recording each bad block
' in the shared BadBlockTable at index adapter * SizeNandBlockSum(0) + block. Report2.Md is a
' bitmask of active adapters, where bit i is adapter i. The routines clear the bit of an adapter
' that fails and give up once the mask reaches 0. Scanning and erasing run in batches of up to 64
' blocks; the driver fills one byte per block, and a clear bit i in that byte marks adapter i's
' block as bad. After a scan or an erase, CheckNandBadBlockOverrunByMd reports the lists and
' enforces the count and good-region limits.
Option Strict Off
Option Explicit On

Imports UP2013Module.ModuleDLL
Imports UP2013DLL
Partial Friend Class ClassFlash

    '普通版的flash.dll功能函数

#Region "---------------检测坏块"
    ''' <summary>
    ''' Scans one adapter at a time. SetMd is narrowed to that adapter's single bit, so each result
    ''' byte reflects only that chip. Blocks found bad are set to 1 in BadBlockTable and listed in
    ''' hex per adapter. Entries already set are never cleared here, so marks from earlier scans
    ''' persist.
    ''' </summary>
    Private Function CheckNandBadBlock() As Boolean
        ' bb only holds the block number currently being decoded. bbv is the 64-entry result
        ' buffer, one byte per block in the batch.
        Dim e, sp, i, j, k As Integer, d As gRes, bb() As Long, bbv() As Byte
        Dim bbAll() As ArrayList
        Dim bw As Integer, sa As Integer, sm As Integer, ss As Integer, sb As Integer, sbp As Integer, sblock As Integer

        Dim addbb As Integer
        Dim s As Integer, bn As Integer, n As Integer, Tm As Integer

        '报告
        ReportStart("检测坏块", "正在检测坏块" & CalcAdNo(Report2.Md, False) & " ....")

        '设置超时时间
        Tm = mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000
        d = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, Tm)

        d = NandDriver.SetMd(Report2.Md)

        '检测每片nand中坏块
        ReDim bb(8 - 1), bbv(64 - 1), bbAll(8 - 1)

        For i = 0 To mDev.Md - 1
            bbAll(i) = New ArrayList()
        Next
        addbb = mAppIni.BadBlockMarkAddr

        '- 参数
        bn = 0
        bw = mDev.BwNand(bn)
        sa = mDev.SizeNandPage(bn)
        sm = mDev.SizeNandMain(bn)
        ss = mDev.SizeNandSpare(0)
        sb = mDev.SizeNandBlock(bn)
        sblock = mDev.SizeNandBlockSum(bn)
        ' sbp is pages per block, taken before any adjustment. For example, a block of 131072 with
        ' a page of 2048 gives 64.
        sbp = sb \ sa

        '--检查到不再含有spare区时候调整参数
        If ss = 0 Then
            ' With no spare area, the page frame becomes the main size plus 64 bytes and the block
            ' is rebuilt from it. For example, 2048 + 64 = 2112 and 2112 * 64 = 135168.
            sa = sm + 64
            sb = sa * sbp
        End If

        Dim tmp64(64 - 1) As Byte
        Try


            For i = 0 To mDev.Md - 1

                ' 2 ^ i yields a Double and is converted to the adapter's bit mask, so adapter 2
                ' gives 4.
                k = 2 ^ i
                If (Report2.Md And k) <> 0 Then

                    d = NandDriver.SetMd(k)
                    '选择flash
                    If UCase(mDev.types) = "NAND" Then
                        d = NandDriver.SelectCeNand(0)
                    End If
                    '报告
                    s = 64
                    ' Blocks run from 0 to e in steps of 64. Step is evaluated once, so shrinking
                    ' s later only affects the final partial batch.
                    e = sblock - 1
                    For n = 0 To e Step s
                        ' / is floating division, and the result is rounded when stored. For
                        ' example, (0 + 64) * 100 / 1024 = 6.25 becomes 6. Progress is reported
                        ' only when the value changes.
                        sp = (n + s) * 100 / sblock
                        If bn <> sp Then
                            bn = sp
                            Report2.Prog = sp
                            Report()
                        End If
                        ' This trims the last batch to the remaining blocks. For example, with e =
                        ' 999 and n = 960, 960 + 64 > 999, so s = 40 and the batch covers blocks
                        ' 960 to 999.
                        If n + s > e Then s = e - n + 1
                        '置缓冲

                        ReDim bbv(64 - 1)

                        '设置操作
                        d = NandDriver.CheckNandBadBlock(n, s, bw, sb, sa, addbb, k, bbv)
                        ' If isCancel accepts the driver result as a cancellation, the scan ends
                        ' with False.
                        If isCancel(d, "ECM015") Then Return False
                        ' Any other non-OK result clears every adapter bit and fails the whole
                        ' scan.
                        If d <> gRes.KR_OK Then
                            Report2.Md = 0
                            ReportError("操作停止", "检测坏块失败(ECB001)")
                            Return False
                        End If

                        '检查结果

                        For j = 0 To s - 1
                            bb(i) = n + j
                            If (bbv(j) And k) = 0 Then
                                ' The index is the adapter offset plus the block. For example,
                                ' adapter 2 with 1024 blocks per chip and block 5 gives 2053.
                                BadBlockTable(i * sblock + bb(i)) = 1
                                ' Block numbers are kept as hex strings, which the report code
                                ' suffixes with "h".
                                bbAll(i).Add(Hex(bb(i)))
                            End If
                        Next
                    Next n

                End If

            Next

            ' bbCheck is True, so the lists are reported as detected bad blocks before the limits
            ' are applied.
            If Not CheckNandBadBlockOverrunByMd(Report2.Md, True, bbAll) Then Return False

            '恢复适配器
            NandDriver.SetMd(Report2.Md)
            ReportSuccess("检测完成", "检测坏块完成")
            Return True
        Catch ex As Exception
            ' The error text appends n, the first block of the batch that was being processed.
            Report2.Md = 0
            ReportError("检测失败", "检测坏块失败[ECB0FF]" & n & ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Performs the same scan as CheckNandBadBlock, but with one driver call per batch for all
    ''' active adapters together. Each result byte is then decoded for every bit set in Report2.Md.
    ''' </summary>
    Private Function CheckNandBadBlockMd() As Boolean
        Dim e, i, k As Integer, d As gRes, bb() As Long, bbv() As Byte
        Dim bbAll() As ArrayList
        Dim bw As Integer, sa As Integer, sm As Integer, ss As Integer
        Dim si As Integer, sp As Integer, sb As Integer, sbp As Integer, sblock As Integer
        Dim addbb As Integer

        Dim s As Integer, bn As Integer, n As Integer, Tm As Integer

        Try
            '报告
            ReportStart("检测坏块", "正在检测坏块" & CalcAdNo(Report2.Md, False) & " ...")

            '设置超时时间
            Tm = mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000
            d = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, Tm)

            d = NandDriver.SetMd(Report2.Md)

            '选择flash
            If UCase(mDev.types) = "NAND" Then
                d = NandDriver.SelectCeNand(0)
            End If

            '检测每片nand中坏块
            ReDim bb(8 - 1), bbv(64 - 1), bbAll(8 - 1)

            For i = 0 To mDev.Md - 1
                bbAll(i) = New ArrayList()
            Next
            addbb = mAppIni.BadBlockMarkAddr

            '- 参数
            bn = 0
            bw = mDev.BwNand(bn)
            sa = mDev.SizeNandPage(bn)
            sm = mDev.SizeNandMain(bn)
            ss = mDev.SizeNandSpare(0)
            sb = mDev.SizeNandBlock(bn)
            sblock = mDev.SizeNandBlockSum(bn)
            sbp = sb \ sa

            '--检查到不再含有spare区时候调整参数

            If mDev.SizeNandSpare(bn) = 0 Then
                ' In this variant the 64 extra bytes are added to the page size itself, not to the
                ' main-area size.
                sa = sa + 64
                sb = sa * sbp
            End If

            s = 64
            e = sblock - 1
            For n = 0 To e Step s

                sp = (n + s) * 100 / sblock
                If bn <> sp Then
                    bn = sp
                    Report2.Prog = sp
                    Report()
                End If
                If n + s > e Then s = e - n + 1
                '置缓冲

                ReDim bbv(64 - 1)

                '设置操作
                d = NandDriver.CheckNandBadBlock(n, s, bw, sb, sa, addbb, Report2.Md, bbv)
                If isCancel(d, "ECM416") Then Return False
                If d <> gRes.KR_OK Then
                    Report2.Md = 0
                    ReportError("操作停止", "检测坏块失败(ECM001)")
                    Return False
                End If

                '检查结果
                For i = 0 To s - 1
                    ' k walks adapter indexes, and si is its bit. Adapters not in Report2.Md are
                    ' skipped, so their table rows are left untouched.
                    For k = 0 To mDev.Md - 1

                        si = 2 ^ k
                        If (Report2.Md And si) <> 0 Then

                            bb(k) = n + i
                            If (bbv(i) And si) = 0 Then
                                BadBlockTable(k * sblock + bb(k)) = 1
                                bbAll(k).Add(Hex(bb(k)))
                            End If
                        End If
                    Next
                Next

            Next

            If Not CheckNandBadBlockOverrunByMd(Report2.Md, True, bbAll) Then Return False

            ReportSuccess("检测完成", "检测坏块完成")
            Return True
        Catch ex As Exception
            Report2.Md = 0
            ReportError("检测失败", "检测坏块失败[ECM0FF]" & ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Blank-checks every block of every geometry entry in mDev.SizeNand for all active adapters at
    ''' once. Any adapter whose chip reports a block that is not blank is dropped from Report2.Md.
    ''' It returns False on a driver error, on cancellation, or once no adapter remains.
    ''' </summary>
    Private Function CheckNandBadBlockMdByPage0() As Boolean
        Dim ts$ = ""
        Dim d As gRes, i As Integer, p As Integer, blank As Integer, bn As Integer, lastProg As Integer
        Dim tbp As Integer, tbc As Integer, tblock As Integer, tb() As Long, tbv() As Long, blk As Long
        Dim bb() As ArrayList, bba() As String, ba As ArrayList
        ReportStart("检测坏块", "正在检测坏块" & CalcAdNo(Report2.Md, False) & " ......")
        '设置超时时间
        Dim Tm As Integer = mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000
        d = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, Tm)

        d = NandDriver.SetMd(Report2.Md)

        Dim Bw As Integer, Sa As Integer, Sm As Integer, Ss As Integer
        Dim Si As Integer, Sb As Integer, Sblock As Integer


        '检测每片nand中坏块
        ReDim tb(mDev.Md - 1) 'address
        ReDim tbv(mDev.Md - 1) 'index
        ReDim bb(mDev.Md - 1)
        ReDim bba(0)
        For i = 0 To mDev.Md - 1
            bb(i) = New ArrayList()
        Next
        ba = New ArrayList()
        Try
            '开始检查
            For bn = 0 To UBound(mDev.SizeNand)

                ' Driver op 20 is called with the bit for geometry index bn before that entry's
                ' parameters are read.
                Me.NandDriver.op(20, 2 ^ bn)

                '- 参数
                Bw = mDev.BwNand(bn)
                Sm = mDev.SizeNandMain(bn)
                Ss = mDev.SizeNandSpare(bn)
                Sa = mDev.SizeNandPage(bn)
                Sb = mDev.SizeNandBlock(bn)
                Sblock = mDev.SizeNandBlockSum(bn)

                tbp = 0
                tbc = 0
                tblock = Sblock - 1

                '行地址
                blk = 0

                '- 每片的块地址
                For i = 0 To mDev.Md - 1
                    tbv(i) = tbc
                    ' CLng makes the multiplication Long, so block * block size does not overflow
                    ' Integer on large chips.
                    tb(i) = CLng(tbc) * Sb
                Next
                Do

                    ' lastProg starts at 0, so a 0% value is never reported.
                    p = blk * 100 / Sblock
                    If p <> lastProg Then
                        lastProg = p
                        Report2.Prog = p
                        Report()
                    End If


                    '检查
                    blank = Report2.Md
                    '保存查空结果，这个变量会被修改，Rmd的值会与Md不同
                    Dim d1 As Integer = Me.mAppIni.SwBit
                    ' The swap-bit value is forced to 0 when StopBySwapBits is set; otherwise the
                    ' configured SwBit is passed.
                    If Me.mAppIni.StopBySwapBits Then d1 = 0
                    d = NandDriver.BlankNand(tb, Sb, Sa, blank, Report2.Rmd, d1, Me.mAppIni.SwByte)
                    If isCancel(d, "ECM019") Then Return False
                    If d <> gRes.KR_OK Then
                        ' The address is converted from bytes to bus words by dividing by Bw \ 8.
                        ' For example, block 3 with a block size of 131072 on x16 gives 393216 \ 2
                        ' = 30000h.
                        ReportError("查空失败", "查空失败(EBC05), 在缓冲区块 " & blk.ToString & "(" & Hex(blk) & "h), 地址 " & Hex(blk * Sb \ (Bw \ 8)) & "h(x" & Bw.ToString & ").")
                        Return False
                    End If

                    'mRep.Md=全1,mRep.RMd表示1表示已经查过本片，现在把这个改为0，后面检查非空的片还要检查是否查空
                    For i = 0 To mDev.Md - 1
                        Si = 2 ^ i
                        ' An adapter fails when it was asked to check (its bit is set in blank)
                        ' but Rmd does not return its bit.
                        If (blank And Si) <> 0 AndAlso (Report2.Rmd And Si) <= 0 Then
                            ' blank is reloaded from Report2.Md each pass, so a dropped adapter is
                            ' neither checked nor reported again.
                            Report2.Md = Report2.Md And (255 - Si) 'mrep.md是标示行是否需要查空，把该行清0标示已经查空过
                            ReportError(i, "查空错误", "适配器#" & (i + 1).ToString & ": 查空错误(EBC06), 在块 " & tbv(i).ToString & "(" & Hex(tbv(i)) & "h), 地址" & Hex(tbv(i) * Sb \ (Bw \ 8)) & "h(x" & Bw.ToString & ")")
                            If Report2.Md = 0 Then
                                ReportError("查空失败", "查空器件失败(EBC07)")
                                Return False
                            End If

                        End If
                    Next
                    ' tbp counts the blocks checked. Exiting at Sblock means blocks 0 to Sblock -
                    ' 1 are each checked exactly once.
                    tbp = tbp + 1

                    '下一个行地址
                    If tbp = Sblock Then Exit Do
                    blk = blk + 1
                    For i = 0 To mDev.Md - 1
                        tbv(i) = blk
                        ' All adapters are advanced to the same block address, computed as Long
                        ' because blk is Long.
                        tb(i) = blk * Sb
                    Next

                Loop Until blk = Sblock

                '报告坏块
                For i = 0 To mDev.Md - 1
                    If (Report2.Md And CInt(2 ^ i)) <> 0 Then
                        If bb(i) IsNot Nothing AndAlso bb(i).Count > 0 Then

                            ReDim bba(bb(i).Count - 1)
                            For tbc = 0 To bb(i).Count - 1
                                bba(tbc) = bb(i)(tbc).ToString & "h"
                            Next
                            ' Long lists show only the first BadBlockMaxCound entries, followed by
                            ' the last entry.
                            If bb(i).Count > mAppIni.BadBlockMaxCound Then
                                ts = String.Join(",", bba, 0, mAppIni.BadBlockMaxCound) & "..." & bb(i)(bb(i).Count - 1).ToString & "h."
                            Else
                                ts = String.Join(",", bba) & "."
                            End If
                            ReportAlarm("适配器#" & (i + 1).ToString & ": 跳过芯片坏块数目共 " & bb(i).Count.ToString & "块: " & ts, False)
                        End If
                    End If
                Next

            Next

            ReportSuccess(Lang("查空成功", "Blank check success"), Lang("查空整片器件成功", "Blank check device success."))

            Return True

        Catch ex As Exception
            Report2.Md = 0
            ' An exception clears the mask and shows the exception text in a message box instead
            ' of going through ReportError.
            MsgBox(ex.ToString())
            Return False
        End Try

    End Function


    ''' <summary>
    ''' d is the adapter index. When StopByGoodBlocks is off, this always returns True. Otherwise it
    ''' returns False if any block from GoodBlockStart(0) to GoodBlockEnd(0) is marked bad, and sets
    ''' bbNum to those blocks. For example, bad blocks 10h and 1Ah give "10,1A.".
    ''' </summary>
    Private Function CheckGoodBlockOn(ByVal d As Integer, ByRef bbNum$) As Boolean
        If mAppIni.StopByGoodBlocks Then
            bbNum = ""
            Dim e As Integer, bbc As Integer = 0
            For e = mAppIni.GoodBlockStart(0) To mAppIni.GoodBlockEnd(0)
                If BadBlockTable(d * mDev.SizeNandBlockSum(0) + e) > 0 Then
                    bbNum = bbNum & Hex(e) & ","
                    bbc = bbc + 1
                    ' Collection stops once the count exceeds BadBlockMaxCound, so at most
                    ' BadBlockMaxCound + 1 blocks are listed.
                    If bbc > mAppIni.BadBlockMaxCound Then Exit For
                End If
            Next
            If bbc > 0 Then
                ' The trailing comma is replaced with a period.
                bbNum = Left(bbNum, bbNum.Length - 1) & "."
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' For each adapter in smd, reports its list as either detected bad blocks (bbCheck True) or
    ''' new bad blocks after erase. It then counts every marked block in BadBlockTable, not just the
    ''' list. An adapter is dropped when that count exceeds the limit or when the good-block region
    ''' contains bad blocks. The result is False only when every adapter is dropped or an exception
    ''' occurs.
    ''' </summary>
    Private Function CheckNandBadBlockOverrunByMd(ByVal smd As Integer, ByVal bbCheck As Boolean, ByVal bbAll() As ArrayList) As Boolean
        Dim bbNa() As String, bbN As String
        Dim nn As Integer, nni As Integer
        Dim bbc As Integer
        Dim bbAllSmd As Integer, bbAlltr As Integer, tssm$ = ""

        Try

            bbc = 0
            For nn = 0 To mDev.Md - 1

                bbAllSmd = 2 ^ nn
                If (smd And bbAllSmd) <> 0 Then

                    '检查坏块
                    If bbCheck Then
                        ' When bbCheck is set and the list is empty, the adapter is only noted as
                        ' having no bad blocks, and the count and region checks below are skipped
                        ' for it.
                        If bbAll(nn).Count = 0 Then

                            tssm = tssm & "#" & (nn + 1).ToString & ", "
                            Continue For

                        Else

                            ReDim bbNa(bbAll(nn).Count - 1)
                            For nni = 0 To bbAll(nn).Count - 1
                                bbNa(nni) = bbAll(nn)(nni).ToString & "h"
                            Next

                            ' Lists longer than the limit are cut to the first BadBlockMaxCound
                            ' entries. For example, with a limit of 3 and five blocks, the text is
                            ' "1h,2h,3h...".
                            If bbAll(nn).Count > mAppIni.BadBlockMaxCound Then
                                bbN = String.Join(",", bbNa, 0, mAppIni.BadBlockMaxCound) & _
                                      "..."
                            Else
                                bbN = String.Join(",", bbNa) & "."
                            End If

                            ReportAlarm(nn, Lang("检测到芯片坏块数目共 " & bbAll(nn).Count.ToString & "块: ", "Total " & bbAll(nn).Count.ToString & " bad blocks detected, and in the block: ") & bbN, False)
                        End If


                    Else
                        If bbAll(nn).Count > 0 Then

                            ReDim bbNa(bbAll(nn).Count - 1)
                            For nni = 0 To bbAll(nn).Count - 1
                                bbNa(nni) = bbAll(nn)(nni).ToString & "h"
                            Next

                            If bbAll(nn).Count > mAppIni.BadBlockMaxCound Then
                                bbN = String.Join(",", bbNa, 0, mAppIni.BadBlockMaxCound) &
                                      "..."
                            Else
                                bbN = String.Join(",", bbNa) & "."
                            End If

                            ReportAlarm(nn, Lang("擦除后新坏块数目共 " & bbAll(nn).Count.ToString & "块: ", "Total " & bbAll(nn).Count.ToString & " new bad blocks after erasure, and in the block: ") & bbN, False)
                        End If

                    End If

                    bbc = 0
                    ' The whole table row is counted, using the same SizeNandBlockSum(0) stride as
                    ' the scanners, so marks from earlier operations count too.
                    For bbAlltr = 0 To mDev.SizeNandBlockSum(0) - 1
                        If _
                            BadBlockTable(nn * mDev.SizeNandBlockSum(0) + bbAlltr) > _
                            0 Then

                            bbc = bbc + 1

                        End If
                    Next
                    If _
                        mAppIni.StopByBadBlockCount = True And bbc > mAppIni.BadBlockMaxCound Then

                        Report2.Info = Lang(
                                             "操作停止(ECB002)! 检测到芯片坏块数目已超过[允许的坏块最大数目]: ",
                                             "Operation stopped(ECB002)! The number of bad blocks on the chip has exceeded [Maximum number of bad blocks allowed]: ") &
                                             mAppIni.BadBlockMaxCound.ToString
                        ReportError(nn, Lang("检查错误", "Check Error"), Report2.Info)
                        ' The adapter's bit is cleared, and Continue For skips its good-region
                        ' check.
                        Report2.Md = Report2.Md And (255 - bbAllSmd)
                        If Report2.Md = 0 Then
                            ReportError(Lang("操作停止", "Check Failed"), Lang("检测坏块失败(ECB004)", "Failure to detect bad blocks(ECB004)"))
                            Return False
                        End If
                        Continue For

                    End If

                    '检查好块区域
                    If mAppIni.StopByGoodBlocks Then

                        bbc = 0
                        ' The array is sized to the full region, so it can hold every block there
                        ' even if all of them are bad.
                        ReDim bbNa( _
                                   mAppIni.GoodBlockEnd(0) - _
                                   mAppIni.GoodBlockStart(0))
                        For bbAlltr = mAppIni.GoodBlockStart(0) To mAppIni.GoodBlockEnd(0)
                            If _
                                BadBlockTable(nn * mDev.SizeNandBlockSum(0) + _
                                     bbAlltr) > 0 Then

                                bbNa(bbc) = Hex(bbAlltr) & "h"
                                bbc = bbc + 1

                            End If
                        Next
                        If bbc > 0 Then
                            ReDim Preserve bbNa(bbc - 1)
                            Report2.Md = Report2.Md And ( _
                                                      255 - CInt(2 ^ nn))
                            ' This message is cut at 8 entries, independently of BadBlockMaxCound.
                            If bbc > 8 Then
                                bbN = String.Join(",", bbNa, 0, 8) & _
                                      "..."
                            Else
                                bbN = String.Join(",", bbNa) & "."
                            End If

                            Report2.Info = Lang(
                                                 "操作停止(ECB003)! 检测到芯片[必须保证好块的区域]含有坏块, 在块: ",
                                                 "Operation stopped(ECB003)! Bad blocks are detected in the chip [area where good blocks must be guaranteed], and in the block: ") &
                                                 bbN
                            ReportError(nn, Lang("检查错误", "Check Error"), Report2.Info)
                            Report2.Md = Report2.Md And (255 - bbAllSmd)
                            If Report2.Md = 0 Then
                                ReportError(Lang("操作停止", "Check Failed"), Lang("检测坏块失败(ECB005)", "Failure to detect bad blocks(ECB005)"))
                                Return False
                            End If
                        End If
                    End If

                End If

            Next

            '警告
            If tssm <> "" Then
                ' The trailing ", " is removed. For example, "#1, #3, " becomes "#1, #3".
                tssm = Left(tssm, tssm.Length - 2)
                ReportAlarm("适配器" & tssm & ": 芯片没有坏块", False)
            End If

            Return True

        Catch ex As Exception
            ' An exception clears every adapter and returns False after reporting the text as an
            ' alarm.
            Report2.Md = 0
            ReportAlarm("Systerm error: " & ex.ToString, False)
            Return False
        End Try

    End Function

#End Region
#Region "--------------擦除"

    '-- 擦除

    Private Function EraseNand(ByVal forceErase As Boolean, ByVal displayBb As Boolean) As Boolean
        ' Erases all blocks in batches of 64. When forceErase is set, the bad-block table is
        ' zeroed first so every block is erased. Otherwise, known bad blocks are masked out per
        ' adapter. Blocks the driver reports as failing become new bad blocks: they are marked in
        ' the table, then overwritten with a zero-filled block on their own adapter. The list of
        ' known and new bad blocks then goes through CheckNandBadBlockOverrunByMd.
        Dim e As gRes
        Dim i As Integer, Tm As Integer, j As Integer, k As Integer
        Dim l As Integer, m As Integer, p As Integer, lastProg As Integer

        Try

            '报告
            If forceErase Then
                ReportStart("正在擦除", "正在擦除整个器件" & CalcAdNo(Report2.Md, False) & ", 擦除所有块 ...")
            Else
                ReportStart("正在擦除", "正在擦除整个器件" & CalcAdNo(Report2.Md, False) & ", 跳过坏块 ...")
            End If

            '设置超时时间
            Tm = mOpt.TimeEraseNand
            e = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, Tm)

            e = NandDriver.SetMd(Report2.Md)

            '选择flash
            If UCase(mDev.types) = "NAND" Then
                e = NandDriver.SelectCeNand(0)
            End If
            ' This holds 8 rows of SizeNandBlockSum(0) entries, all zero. For example, 1024 blocks
            ' per chip gives 8192 entries.
            If forceErase Then ReDim BadBlockTable((mDev.SizeNandBlockSum(0) * 8) - 1) 'force erase, reset the bad block table

            Dim Bw As Integer, Sa As Integer
            Dim Sb As Integer, Sblock As Integer
            Dim b As Integer

            '擦除每片nand
            Dim tb(7) As Long, tbv(63) As Byte
            Dim Mv(63) As Byte, bb(7) As ArrayList, newBb(7) As ArrayList

            For i = 0 To mDev.Md - 1
                bb(i) = New ArrayList()
                newBb(i) = New ArrayList()
            Next
            Bw = mDev.BwNand(0)


            Sa = mDev.SizeNandPage(0)
            Sb = mDev.SizeNandBlock(0)
            Sblock = mDev.SizeNandBlockSum(0)
            l = 64
            p = Sblock - 1
            For j = 0 To p Step l

                '报告
                b = (j + l) * 100 / Sblock
                If b <> lastProg Then
                    lastProg = b
                    Report2.Prog = b

                    Report()
                End If
                If j + l > p Then l = p - j + 1

                '数据
                For m = 0 To l - 1
                    ' Each byte starts at 255 (all adapters erase). XOR clears the bit of each
                    ' adapter whose block is already bad. For example, bad on adapters 0 and 2
                    ' gives 255 Xor 1 Xor 4 = 250.
                    Mv(m) = 255

                    For i = 0 To mDev.Md - 1
                        k = 2 ^ i

                        '检查坏块：mbbt是所有片的坏块表，里面标示了每一片的某一块是坏快还是好快
                        If (Report2.Md And k) <> 0 AndAlso _
                            BadBlockTable(i * Sblock + j + m) > 0 Then

                            Mv(m) = Mv(m) Xor k
                            bb(i).Add(Hex(j + m))
                        End If
                    Next
                Next

                'j是行地址，mv值0坏快，255好快
                ReDim tbv(64 - 1)
                e = NandDriver.EraseNandBlock(j, l, Sb, Sa, Report2.Md, Mv, tbv) '擦除的是行地址
                If isCancel(e, "ECM017") Then Return False
                If e <> gRes.KR_OK Then
                    Report2.Md = 0
                    ReportError(Lang("擦除失败", "Erase Failed"), Lang("擦除器件失败", "Erase device failed") & "(EED002)")
                    Return False
                End If

                '检查bad block information

                '重新构建新坏块表并验证数据
                For m = 0 To l - 1
                    For i = 0 To mDev.Md - 1
                        k = 2 ^ i
                        If (Report2.Md And k) <> 0 Then

                            'm+j是每片的行地址，tbv是每片的数据：255好块，0坏快
                            tb(i) = j + m
                            ' Only blocks not already marked count as new, so blocks masked out
                            ' before the erase are not listed twice.
                            If (tbv(m) And k) = 0 AndAlso BadBlockTable(i * Sblock + tb(i)) = 0 Then

                                '标记为坏快，并置bad block table标示该块是坏块
                                BadBlockTable(i * Sblock + tb(i)) = 1
                                newBb(i).Add(Hex(tb(i)))

                                '更新bad block information
                                bb(i).Add(Hex(tb(i)))
                            End If
                        End If

                    Next
                Next

            Next

            Dim bbp As Integer, bbc As Integer, bbL As Integer
            ' ReDim without Preserve resets every address to 0 before the write stage.
            ReDim tb(0 To mDev.Md - 1)
            Dim w() As Byte
            Dim tmpBB() As Integer


            ' bbc is pages per block. Without a spare area, each page frame is Sa + 64. For
            ' example, 2048 + 64 = 2112, times 64 pages gives bbL = 135168.
            bbc = Sb \ Sa
            If mDev.SizeNandSpare(0) = 0 Then
                bbp = Sa + 64 'p1帧长度
                bbL = bbp * bbc
            Else
                bbp = Sa
                bbL = Sb
            End If
            ' w is never filled, so each new bad block is written with zeros.
            ReDim w(0 To bbL - 1)


            Tm = mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000
            NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, Tm)


            e = NandDriver.SetMd(Report2.Md)

            '选择flash
            If UCase(mDev.types) = "NAND" Then
                e = NandDriver.SelectCeNand(0)
            End If

            'BadBlock Information
            For i = 0 To mDev.Md - 1
                k = 2 ^ i

                If (Report2.Md And k) <> 0 Then
                    If newBb(i).Count <> 0 Then

                        ReDim tmpBB(newBb(i).Count - 1)
                        For j = 0 To newBb(i).Count - 1
                            ' The hex strings are parsed back to numbers. For example, "1A"
                            ' becomes 26.
                            tmpBB(j) = CInt("&H" & newBb(i)(j).ToString)
                        Next
                        ' The driver is narrowed to this adapter so that the write reaches only
                        ' the chip with the new bad block.
                        NandDriver.SetMd(k)
                        For Each j In tmpBB
                            ' The byte address is the block times the frame-based block length.
                            ' For example, 26 * 135168 = 3514368.
                            tb(i) = CLng(j) * bbL
                            e = NandDriver.WriteNand(w, tb, bbL, bbp, k, Report2.Rmd)
                            If isCancel(e, "ECM000") Then Return False
                            If e <> gRes.KR_OK Then
                                Report2.Md = 0
                                ReportError(Lang("擦除失败", "Erase Failed"), Lang("擦除器件失败", "Erase device failed") & "(EED003)")
                                Return False
                            End If
                        Next
                    End If
                End If
            Next
            '验证bad block

            If CheckNandBadBlockOverrunByMd(Report2.Md, displayBb, bb) = False Then Return False

            ReportSuccess(Lang("擦除完成", "Erase success"), Lang("擦除器件完成", "Erase device success."))
            Return True
        Catch ex As Exception
            ' An exception clears all adapters, posts the exception text as an alarm, and then
            ' reports the erase error.
            Report2.Md = 0
            ReportAlarm(ex.ToString, False)
            ReportError(Lang("擦除错误", "Erase Error"), Lang("擦除器件错误(EED0FF)", "Erase device error(EED0FF)"))
            Return False
        End Try

    End Function

#End Region
#Region "-------------编程"

#End Region
#Region "-------------读取"

#End Region
#Region "-------------校验，空白检测"
#End Region


End Class
