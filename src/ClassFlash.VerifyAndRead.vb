' Verifies a NAND device against the buffer file Buffer0.buf one partition at a time, and reads
' every block of one adapter back into that same file along with a Buffer0.par record. Both
' functions first set the driver timeout from PulseNand and the block size, then set the adapter
' bitmask, and select chip enable 0 for NAND types, before any transfer. VerifyNand walks the flat
' six-value partition table mPart and pairs each buffer block with a source block on each adapter,
' counting bad blocks from BadBlockTable. It removes adapters from the shared Report2.Md mask as
' they fail, and the run fails once that mask is empty. ReadNandAllBlocks writes each block at its
' device byte offset, adds its bytes into a whole-buffer checksum and stores the formatted total
' in mOpt.ChecksumValue(0).
Imports System.IO
Imports UP2013DLL
Imports UP2013Module

Partial Class ClassFlash

#Region "VerifyNand"
    ''' <summary>
    ''' Compares buffer blocks in Buffer0.buf with device blocks and returns False as soon as no
    ''' adapter bit remains in Report2.Md, after a driver failure or cancel, or on an exception;
    ''' each of these paths closes the file stream first.
    ''' </summary>
    Private Function VerifyNand(ByVal AccessUserBlocks As Boolean, ByVal SpareDataWithEcc As Boolean) As Boolean
        Dim PLBar As Integer
        Dim Res As ModuleDLL.gRes

        ' 脉冲数据
        Dim PulseTime As Integer
        ' Pulse time grows with the pulse setting times the block size: PulseNand 100 and a
        ' 131072-byte block give 100*131072\20000 = 655, plus 3000 = 3655; the integer \ division
        ' truncates.
        PulseTime = mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000

        ' 2013,07,03,移到 setmd前,优化速度
        Res = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, PulseTime)

        ' Report2.Md holds one bit per adapter, with bit n for adapter #n+1 as the messages number
        ' them; it is passed here and narrowed below as adapters fail.
        Res = NandDriver.SetMd(Report2.Md)
        ' UCase makes the type test case-insensitive; other device types skip the chip-enable
        ' selection.
        If UCase(mDev.types) = "NAND" Then Res = NandDriver.SelectCeNand(0)

        Dim LoopIndex As Integer              ' 循环因子
        Dim Md As Integer
        Dim Mp As Integer
        Dim LastProg As Integer                     ' 当前进度
        Dim Prog As Integer                     ' 进度
        Dim MdMask As Integer
        Dim BwNand As Integer                     ' 位宽
        Dim SizeNandMain As Integer                     ' NAND主数据区大小（字节数）
        Dim SizeNandSpare As Integer                     ' NAND备用数据区大小（字节数）
        Dim SizeNandPage As Integer                     ' 页大小
        Dim SizeNandBlock As Integer                     ' 块大小
        Dim SizeNandBlockSum As Integer                     ' 总块数
        Dim BlockSizePage As Integer                     ' 块内页数
        Dim i As Integer
        Dim DataLength As Long
        Dim WorkingBuffer(SizeNandBlock - 1) As Byte
        Dim MorSBuf(SizeNandPage - 1) As Byte                          ' 主数据加备用数据码
        ' These per-adapter arrays are indexed 0 to mDev.Md-1. SourceAddress holds the block
        ' number to compare next and LastBlock holds its byte address on the device.
        Dim LastBlock(mDev.Md - 1) As Long                     ' 读取的最后页
        Dim SourceAddress(mDev.Md - 1) As Long                 ' 每个芯片的Limit起始地址
        Dim SourceChecksum(mDev.Md - 1) As Long
        ' Bad blocks counted within the current partition only; the count is reset at each
        ' partition start and compared with Pmax.
        Dim ErrorBadBlock(mDev.Md - 1) As Integer     ' 错误的坏块数

        ' 校验错误时的，错误的块
        Dim Rerr_badblock() As String = New String(0) {}

        ' Hex block numbers of every bad block met per adapter across all partitions; unlike
        ' ErrorBadBlock these lists are never cleared, so they feed the final summary.
        Dim Rerr_BadBlocks(mDev.Md - 1) As ArrayList

        Dim Rerr_blank As New ArrayList
        Dim SwByte As Integer                      ' 用于字节比较法的字节号
        Dim SwBit As Integer                      ' 开关位逻辑
        Dim curBufferBlock As Integer

        For i = 0 To mDev.Md - 1
            Rerr_BadBlocks(i) = New ArrayList
        Next

        SwByte = mAppIni.SwByte
        SwBit = mAppIni.SwBit
        ' With StopBySwapBits on, SwBit is forced to 0 before both values go to the driver and
        ' into the start message.
        If mAppIni.StopBySwapBits Then SwBit = 0

        LoopIndex = 0
        BwNand = mDev.BwNand(LoopIndex)
        SizeNandMain = mDev.SizeNandMain(LoopIndex)
        SizeNandSpare = mDev.SizeNandSpare(LoopIndex)
        SizeNandPage = mDev.SizeNandPage(LoopIndex)
        SizeNandBlock = mDev.SizeNandBlock(LoopIndex)
        SizeNandBlockSum = mDev.SizeNandBlockSum(LoopIndex)
        ' Geometry comes from index 0 and is applied to every adapter; e.g. a 131072-byte block of
        ' 2048-byte pages gives 64 pages per block.
        BlockSizePage = SizeNandBlock \ SizeNandPage

        ReportStart(Lang("正在校验", "Verifying"), "正在校验器件" & CalcAdNo(Report2.Md, False) & "," & SwBit.ToString & "/" & SwByte.ToString & " ...")

        ' 遍历文件
        Dim fs As New FileStream(mOpt.BufferPath & "\Buffer0.buf", FileMode.Open, FileAccess.Read, FileShare.Read)
        Try

            ' mPart is a flat table with six integers per partition. Fields 0, 1, 2, 4 and 5 are
            ' the first block, last block, buffer block count, bad-block limit and first buffer
            ' block; a 12-entry table gives partitions 0 and 1.
            For i = 0 To mPart.Length \ 6 - 1

                Dim Pfirst As Integer
                Dim Plen As Integer
                Dim Pblank As Integer
                Dim Pmax As Integer     ' 允许的最大坏块数目

                Pfirst = mPart(6 * i)                  ' 起始块号
                Plen = mPart(1 + 6 * i)                  ' 校验长度（末块号）
                Pblank = mPart(2 + 6 * i)                  ' 空缺块数
                Dim Pcheck As Integer = mPart(3 + 6 * i)
                Pmax = mPart(4 + 6 * i)                  ' 允许的最大坏块数目
                ' PLBar is the buffer block index; it sets both the file offset and the progress
                ' bar, and it advances across the partition's Pblank blocks.
                PLBar = mPart(5 + 6 * i)                  ' 当前缓冲区所占坏块号

                ' With per-partition limits enabled, the limit taken from mPart is replaced by
                ' BadBlockMaxCoundByPart(i).
                If mAppIni.BadBlockMaxByPart Then
                    ' 分区支持
                    Pmax = mAppIni.BadBlockMaxCoundByPart(i)                          ' 最大坏块数目
                End If

                ' A partition with no buffer blocks has nothing to compare; it is reported and
                ' skipped without touching the per-adapter state.
                If Pblank = 0 Then
                    ReportAlarm("Skip blank partition " & (i + 1).ToString, False)
                    Continue For
                End If

                curBufferBlock = 0

                ' Every adapter restarts at the partition's first block with a zero bad-block
                ' count. CLng keeps the byte address from overflowing Integer: block 20000 ×
                ' 131072 = 2,621,440,000, which is above 2,147,483,647.
                For LoopIndex = 0 To mDev.Md - 1
                    ErrorBadBlock(LoopIndex) = 0

                    SourceAddress(LoopIndex) = Pfirst                                             ' 记录下个源起址

                    LastBlock(LoopIndex) = CLng(Pfirst) * SizeNandBlock                                 ' 记录下个源起址
                Next

                ' One pass per buffer block: choose each adapter's source block, verify, then
                ' advance. The loop ends after Pblank passes or when no adapter has a source block
                ' left.
                While (True)
                    ' 进度
                    Prog = CInt((PLBar * 100) / SizeNandBlockSum)
                    ' Progress is measured against the whole device, so PLBar 512 on a 1024-block
                    ' device gives 50; the cap covers buffer indices past the block count.
                    If Prog > 100 Then Prog = 100

                    ' Report is called only when the percentage changes.
                    If LastProg <> Prog Then
                        LastProg = Prog
                        Report2.Prog = Prog
                        Report()
                    End If

                    ' Md is a per-pass copy of Report2.Md. Clearing a bit in Md only skips that
                    ' adapter for this buffer block, while clearing it in Report2.Md removes the
                    ' adapter for the rest of the run.
                    Md = Report2.Md

                    ' 2013.01.07
                    ' SkipBadBlock=2,作为有效块处理：连续 有效块数*(最大坏块数+1)
                    If mAppIni.SkipBadBlockMode = gBadBlockMode.Hardcopy Then
                        ' In Hardcopy mode the source block advances exactly one per buffer block,
                        ' in lockstep with PLBar. A bad block is not skipped over; the adapter
                        ' sits out that pass and its bad-block count rises.
                        For LoopIndex = 0 To mDev.Md - 1
                            ' 对应的芯片bit
                            MdMask = 2 ^ LoopIndex
                            ' VB treats a nonzero And result as True, so this tests the adapter's
                            ' bit; e.g. Md = &H05 with LoopIndex 2 gives MdMask 4 and a match.
                            If (Md And MdMask) Then
                                ' 需要校验
                                Mp = SourceAddress(LoopIndex)
                                LastBlock(LoopIndex) = CLng(Mp) * SizeNandBlock
                                ' BadBlockTable holds one row of SizeNandBlockSum entries per
                                ' adapter: adapter 2, block 5 on a 1024-block device reads entry
                                ' 2*1024+5 = 2053. A value above 0 marks a bad block.
                                If BadBlockTable(LoopIndex * SizeNandBlockSum + Mp) > 0 Then
                                    ' 坏块，存在一个BBT的Buffer，BBT一块缓冲，保持
                                    Md = Md And (&HFF - MdMask)
                                    ' &HFF - MdMask clears only this adapter's bit in the per-pass
                                    ' mask, e.g. &H07 And &HFB = &H03, so this buffer block is not
                                    ' compared with the bad block.
                                    ErrorBadBlock(LoopIndex) += 1


                                    Rerr_BadBlocks(LoopIndex).Add(Hex(Mp))
                                    If Report2.MassMode Then
                                        SaveLogSite(Report2.AppId, "适配器#" & (LoopIndex + 1).ToString & ": 忽略坏块, 在块 " & Mp & "(" & Hex(Mp) & "h).")
                                    Else
                                        SaveLogNormal("适配器#" & (LoopIndex + 1).ToString & ": 忽略坏块, 在块 " & Mp & "(" & Hex(Mp) & "h).")
                                    End If
                                    ' Because the lists only grow, this alarm with the first three
                                    ' bad blocks fires once per adapter per run, when the third
                                    ' bad block is found.
                                    If Rerr_BadBlocks(LoopIndex).Count = 3 Then
                                        ReportAlarm("适配器#" & (LoopIndex + 1).ToString & ": 忽略坏块, 在块 " & Rerr_BadBlocks(LoopIndex).Item(0).ToString & "h," & Rerr_BadBlocks(LoopIndex).Item(1).ToString & "h," & Rerr_BadBlocks(LoopIndex).Item(2).ToString & "h...", False)
                                    End If
                                End If

                                ' 判定坏块情况
                                ' EVP43
                                If ErrorBadBlock(LoopIndex) > Pmax Then
                                    ' Going over the partition's limit removes the adapter from
                                    ' Report2.Md for good, and once that empties the mask the
                                    ' whole verify fails.
                                    Md = Md And (&HFF - MdMask)
                                    Report2.Md = Report2.Md And (&HFF - MdMask)
                                    ReportError(LoopIndex, "校验错误", "适配器#" & (LoopIndex + 1).ToString & ": 校验错误(EVP43), 在块 " & Mp.ToString & "(" & Hex(Mp) & "h), 坏块超限(" & ErrorBadBlock(LoopIndex) & "/" & Rerr_BadBlocks(LoopIndex).Count & ">" & Pmax.ToString & ")!")
                                    If Report2.Md = 0 Then
                                        ReportError("校验失败", "校验器件失败(EVP44)")
                                        fs.Close()
                                        Return False
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' 非 SkipbadBlockMode=2模式
                        ' SkipBadBlock=0模式，有多少块坏块，则跳过多少块
                        ' SkipBadBlock=1模式，不能在文件的末块安排坏块，否则数据出错
                        '      初次安排校验时，须检查这一点

                        For LoopIndex = 0 To mDev.Md - 1
                            ' 对应的芯片bit
                            MdMask = 2 ^ LoopIndex
                            ' Skip and Partition modes scan forward from the current source block
                            ' to the partition's last block, counting each bad block until a good
                            ' one is found.
                            If (Md And MdMask) Then
                                ' 需要校验
                                For Mp = SourceAddress(LoopIndex) To Plen
                                    ' 必须识备坏块，跳过识别
                                    If BadBlockTable(LoopIndex * SizeNandBlockSum + Mp) = 0 Then
                                        ' The first good block becomes this pass's source, and the
                                        ' next pass resumes scanning from the block after it.
                                        SourceAddress(LoopIndex) = Mp
                                        LastBlock(LoopIndex) = CLng(Mp) * SizeNandBlock
                                        Exit For
                                    End If

                                    ' 如果是坏块
                                    ErrorBadBlock(LoopIndex) += 1

                                    Rerr_BadBlocks(LoopIndex).Add(Hex(Mp))
                                    If Report2.MassMode Then
                                        SaveLogSite(Report2.AppId, "适配器#" & (LoopIndex + 1).ToString & ": 跳过坏块, 在块 " & Mp & "(" & Hex(Mp) & "h/0x" & Hex(Mp * mDev.SizeNandBlock(0)) & ").")
                                    Else
                                        SaveLogNormal("适配器#" & (LoopIndex + 1).ToString & ": 跳过坏块, 在块 " & Mp & "(" & Hex(Mp) & "h/0x" & Hex(Mp * mDev.SizeNandBlock(0)) & ").")
                                    End If
                                    If Rerr_BadBlocks(LoopIndex).Count = 3 Then
                                        ReportAlarm("适配器#" & (LoopIndex + 1).ToString & ": 跳过坏块, 在块 " & Rerr_BadBlocks(LoopIndex).Item(0).ToString & "h," & Rerr_BadBlocks(LoopIndex).Item(1).ToString & "h," & Rerr_BadBlocks(LoopIndex).Item(2).ToString & "h...", False)
                                    End If

                                    ' 判定坏块情况
                                    ' EVP03
                                    If ErrorBadBlock(LoopIndex) > Pmax Then
                                        ' Past the limit the adapter is removed for good. The Exit
                                        ' For below leaves Mp on this bad block, so the Mp > Plen
                                        ' test after the scan does not apply.
                                        Md = Md And (&HFF - MdMask)
                                        Report2.Md = Report2.Md And (&HFF - MdMask)
                                        ReportError(LoopIndex, "校验错误", "适配器#" & (LoopIndex + 1).ToString & ": 校验错误(EVP03), 在块 " & Mp.ToString & "(" & Hex(Mp) & "h), 所在分区" & (i + 1).ToString & " 坏块超限(" & ErrorBadBlock(LoopIndex) & "/" & Rerr_BadBlocks(LoopIndex).Count & ">" & Pmax.ToString & ")!")
                                        If Report2.Md = 0 Then
                                            ReportError("校验失败", "校验器件失败(EVP04)")
                                            fs.Close()
                                            Return False
                                        End If
                                        Exit For
                                    End If

                                    ' EVP13
                                    If Mp = Plen Then
                                        ' The partition's last block is bad and there is nothing
                                        ' left to scan; in Partition mode this fails the adapter.
                                        If mAppIni.SkipBadBlockMode = gBadBlockMode.Partition Then        ' 使能跳过bad block
                                            ' 最后一块为 bad block
                                            Md = Md And (&HFF - MdMask)
                                            Report2.Md = Report2.Md And (&HFF - MdMask)
                                            ReportError(LoopIndex, "校验错误", "适配器#" & (LoopIndex + 1).ToString & ": 校验错误(EVP13), 在块 " & Mp.ToString & "(" & Hex(Mp) & "h), 芯片所在分区" & (i + 1).ToString & " 末块(" & Hex(Mp) & "h)为坏块, 已没空闲块校验数据块(" & Hex(PLBar) & "h)!")

                                            If Report2.Md = 0 Then
                                                ReportError("校验失败", "校验器件失败(EVP014)")
                                                fs.Close()
                                                Return False

                                            End If
                                        End If

                                        ' EVP23
                                        If mAppIni.SkipBadBlockMode = gBadBlockMode.Skip Then
                                            ' 不忽略坏块，检查总的坏块是否已够PBar数目
                                            If Pblank + ErrorBadBlock(LoopIndex) > mDBT_Count Then
                                                ' 坏块合计数已超所有的缓冲坏块组全集
                                                Md = Md And (&HFF - MdMask)
                                                ' Here the buffer blocks plus the bad blocks found
                                                ' exceed mDBT_Count, e.g. 10 + 3 > 12, so the
                                                ' adapter is removed for good.
                                                Report2.Md = Report2.Md And (&HFF - MdMask)
                                                ReportError(LoopIndex, "校验错误", "适配器#" & (LoopIndex + 1).ToString & ": 校验错误(EVP23), 在块 " & Mp.ToString & "(" & Hex(Mp) & "h), 末块(" & Hex(Mp) & "h)为坏块，并且坏块数目共 " & (Rerr_BadBlocks(LoopIndex).Count).ToString & "块, 已没空闲块校验有效数据块(共 " & mDBT_Count.ToString & "块)!")
                                                If Report2.Md = 0 Then
                                                    ReportError("校验失败", "校验器件失败(EVP024)")
                                                    fs.Close()
                                                    Return False

                                                End If
                                            End If
                                        End If

                                        ' Exit For here leaves Mp equal to Plen, so the Mp > Plen
                                        ' test below does not clear this adapter's bit.
                                        Exit For
                                    End If

                                    ' With StopByGoodBlocks on, any bad block inside
                                    ' GoodBlockStart(0) to GoodBlockEnd(0) fails the adapter,
                                    ' because that range must hold only good blocks.
                                    If mAppIni.StopByGoodBlocks And (Mp >= mAppIni.GoodBlockStart(0) And Mp <= mAppIni.GoodBlockEnd(0)) Then
                                        Md = Md And (&HFF - MdMask)
                                        Report2.Md = Report2.Md And (&HFF - MdMask)
                                        ReportError(LoopIndex, "校验错误", "适配器#" & (LoopIndex + 1).ToString & ": 校验错误(EVP01), 在块 " & Mp.ToString & "(" & Hex(Mp) & "h), 位于 [必须保证好块的区域]!")
                                        If Report2.Md = 0 Then
                                            ReportError("校验失败", "校验器件失败(EVP02)")
                                            fs.Close()
                                            Return False

                                        End If
                                        Exit For
                                    End If
                                Next

                                ' A scan that finished without Exit For leaves Mp at Plen + 1,
                                ' meaning no good block remained, so the adapter sits out this
                                ' pass. Once Md is empty no other adapter has a bit left, so the
                                ' adapter loop ends early.
                                If Mp > Plen Then
                                    Md = Md And (&HFF - MdMask)
                                    If Md = 0 Then Exit For
                                End If
                            End If
                        Next
                    End If

                    ' The comparison runs only if some adapter still has a source block for this
                    ' pass.
                    If (Md > 0) Then
                        '  校验
                        DataLength = CLng(PLBar) * SizeNandBlock
                        ' DataLength is the byte offset of buffer block PLBar in Buffer0.buf, e.g.
                        ' 3 × 131072 = 393216. LastBlock gives each selected adapter its own
                        ' device address, so one buffer block can be compared against a different
                        ' block on each adapter.
                        Res = NandDriver.VerifyNand(fs, DataLength, LastBlock, SizeNandBlock, SizeNandPage, Md, Report2.Rmd, SwBit, SwByte)
                        If isCancel(Res, "ECM030") Then
                            fs.Close()
                            Return False
                        End If

                        ' A result other than 1 fails the whole run rather than one adapter, so
                        ' Report2.Md is cleared.
                        If Res <> 1 Then
                            fs.Close()
                            Report2.Md = 0
                            ReportError("校验失败", "校验失败(EVP05), 在缓冲区块 " & PLBar.ToString & "(" & Hex(PLBar) & "h), 地址 " & Hex(PLBar * mDev.SizeNandBlock(0) \ (mDev.BwNand(0) \ 8)) & "h(x" & mDev.BwNand(0) & ").   (" & Now.ToString() & ")")
                            Return False
                        Else
                            ' 2013.5.13,EVP06错误
                            ' 校验不通过的位,也要进行Skipped的加1处理,在每块缓冲区的循环末处理
                            For LoopIndex = 0 To mDev.Md - 1
                                MdMask = 2 ^ LoopIndex

                                ' An adapter that took part in this pass, with its bit set in Md,
                                ' but whose bit is clear in Report2.Rmd failed the compare and
                                ' leaves Report2.Md. Adapters that sat out the pass are not judged
                                ' here.
                                If (Md And MdMask) AndAlso ((Report2.Rmd And MdMask) <= 0) Then
                                    ' 校验不通过的位,也要进行Skipped的加1处理,在每块缓冲区的循环末处理
                                    ' 这里是第1次失败的处理
                                    Report2.Md = Report2.Md And (&HFF - MdMask)
                                    ReportError(LoopIndex, "校验错误", "适配器#" & (LoopIndex + 1).ToString & ": 校验错误(EVP06), 在块 " & SourceAddress(LoopIndex).ToString & "(" & Hex(SourceAddress(LoopIndex)) & "h), 地址" & Hex(SourceAddress(LoopIndex) * mDev.SizeNandBlock(0) \ (mDev.BwNand(0) \ 8)) & "h(x" & mDev.BwNand(0) & "). bufferblock=" & Hex(PLBar) & "h 0x" & Hex(PLBar * mDev.SizeNandBlock(0)))

                                    If Report2.Md = 0 Then
                                        ReportError("校验失败", "校验器件失败(EVP07)")
                                        fs.Close()
                                        Return False

                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' 下一个缓冲区块
                    curBufferBlock += 1
                    ' Pblank counts the partition's buffer blocks: Pblank 3 gives passes for
                    ' PLBar, PLBar+1 and PLBar+2, and then the partition ends.
                    If curBufferBlock = Pblank Then Exit While
                    PLBar += 1

                    ' Every adapter still in Report2.Md advances one block, including those that
                    ' sat out this pass; in the Skip and Partition modes the next scan starts from
                    ' there.
                    For LoopIndex = 0 To mDev.Md - 1
                        MdMask = 2 ^ LoopIndex

                        ' 未被校验过的芯片
                        ' 继续递增源块号
                        If (Report2.Md And MdMask) Then
                            ' 只有在已无块校验且无Bad Block比数则出
                            SourceAddress(LoopIndex) += 1
                            ' Running off the end of the device fails the whole verify in
                            ' Partition mode; in the other modes the adapter only leaves the
                            ' per-pass mask.
                            If SourceAddress(LoopIndex) >= SizeNandBlockSum Then
                                ' 已无块，则看是否可以跳过（在SkipBadBlock=1模式)
                                ' 是否可以跳过（在SkipBadBlock=1模式)
                                ' 判定坏块情况
                                ' EVP08
                                ' 最后一块为 bad block

                                If mAppIni.SkipBadBlockMode = gBadBlockMode.Partition Then
                                    ReportError("校验失败", "校验器件失败(EVP08)")
                                    fs.Close()
                                    Return False

                                Else
                                    Md = Md And (&HFF - MdMask)
                                    ' Exit While ends only this partition, and the loop over
                                    ' partitions continues.
                                    If Md = 0 Then Exit While
                                End If
                            End If
                        End If
                    Next
                End While
            Next
            fs.Close()

            ' 输出坏块和无效块列表
            For LoopIndex = 0 To mDev.Md - 1
                ' The bad-block summary is reported only for adapters that passed, using the
                ' run-wide lists.
                MdMask = 2 ^ LoopIndex
                If (Report2.Md And MdMask) Then
                    If Not Rerr_BadBlocks(LoopIndex) Is Nothing Then
                        If Rerr_BadBlocks(LoopIndex).Count > 0 Then
                            ReDim Rerr_badblock(Rerr_BadBlocks(LoopIndex).Count - 1)
                            For i = 0 To Rerr_BadBlocks(LoopIndex).Count - 1
                                Rerr_badblock(i) = Rerr_BadBlocks(LoopIndex).Item(i).ToString & "h"
                            Next
                            Dim StrPar As String
                            ' Long lists are shortened to the first eight entries plus the last:
                            ' 12 bad blocks print entries 1 to 8, an ellipsis, then entry 12.
                            If Rerr_BadBlocks(LoopIndex).Count() > 10 Then
                                StrPar = String.Join(",", Rerr_badblock, 0, 8) & "..." & Rerr_BadBlocks(LoopIndex).Item(Rerr_BadBlocks(LoopIndex).Count - 1).ToString & "h."
                            Else
                                StrPar = String.Join(",", Rerr_badblock) & "."
                            End If

                            ' The wording follows the mode: Hardcopy ignores bad blocks in place,
                            ' while the other modes skip past them.
                            If mAppIni.SkipBadBlockMode = gBadBlockMode.Hardcopy Then
                                ReportAlarm("适配器#" & (LoopIndex + 1).ToString & ": 忽略芯片坏块数目共 " & Rerr_BadBlocks(LoopIndex).Count.ToString & "块: " & StrPar, False)
                            Else
                                ReportAlarm("适配器#" & (LoopIndex + 1).ToString & ": 跳过芯片坏块数目共 " & Rerr_BadBlocks(LoopIndex).Count.ToString & "块: " & StrPar, False)
                            End If
                        End If
                    End If
                End If
            Next

            ReportSuccess(Lang("校验成功", "Verify success"), Lang("校验器件成功", "Verify device success."))

            Return True
        Catch ex As Exception
            ' An exception clears Report2.Md so every adapter counts as failed, and the full
            ' exception text is raised as an alarm before the EVP0FF error.
            If Not fs Is Nothing Then fs.Close()
            Report2.Md = 0
            ReportAlarm(ex.ToString, False)
            ReportError(Lang("校验错误", "Verify Error"), Lang("校验器件错误", "Verify device error") & "(EVP0FF)!")
            Return False
        End Try
    End Function

#End Region

#Region "ReadNandAllBlocks"
    ''' <summary>
    ''' Reads blocks 0 to EndBlock from the single adapter chosen by AdNoOnce into Buffer0.buf, then
    ''' writes Buffer0.par with one record per block and the whole-buffer checksum. With CalcSum off
    ''' every checksum stays 0.
    ''' </summary>
    Private Function ReadNandAllBlocks(ByVal CalcSum As Boolean) As Boolean
        ReportStart("正在读取", "正在读取器件所有块 #" & mAppIni.AdNoOnce.ToString & " ...")

        Dim StartPosition(0) As Long
        Dim EndPosition(0) As Long
        Dim AddrPosition(0) As Long
        Dim LengPosition(0) As Long
        Dim ChecksumPosition(0) As Long
        Dim gp As Integer = 0

        ' 当前的位置
        Dim sp As Long = 0


        Dim WorkingChecksum As Long
        Dim ReadMode As Integer

        Dim i, J, K As Integer
        Dim Prog0 As Integer
        Dim WholeCheckSum As Long

        Dim loopIndex As Integer
        Dim BwNand As Integer                       ' 位宽
        Dim SizeNandMain As Integer                       ' 主数据区大小
        Dim SizeNandSpare As Integer                       ' 备用数据区大小
        Dim SizeNandPage As Integer                       ' 页大小
        Dim SizeNandBlock As Integer                       ' 块大小
        Dim SizeNandBlockSum As Integer                       ' 总块数
        Dim SourceBuf() As Byte
        Dim BeginBlock As Integer
        Dim EndBlock As Integer
        Dim MaxLoopBlock As Integer

        Dim Res As ModuleDLL.gRes

        ' SPI592由于PCB差异，每次需要单片读
        ReadMode = mAppIni.AdNoOnce - 1
        ' Selects a single adapter bit: AdNoOnce 3 gives 2^2 = 4 (&H04), and AdNoOnce 1 gives bit
        ' 0.
        ReadMode = 2 ^ ReadMode

        ' 脉冲数据
        Dim PulseTime As Integer
        ' Same pulse formula as in VerifyNand.
        PulseTime = mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000

        Res = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, PulseTime)

        ' 2013,7.4，改为读取时再设置
        Res = NandDriver.SetMd(ReadMode)
        If UCase(mDev.types) = "NAND" Then Res = NandDriver.SelectCeNand(0)

        ' 初始化
        loopIndex = 0
        BwNand = mDev.BwNand(loopIndex)
        SizeNandMain = mDev.SizeNandMain(loopIndex)
        ' All geometry is taken from index 0.
        SizeNandSpare = mDev.SizeNandSpare(0)
        SizeNandPage = mDev.SizeNandPage(loopIndex)
        SizeNandBlock = mDev.SizeNandBlock(loopIndex)
        SizeNandBlockSum = mDev.SizeNandBlockSum(loopIndex)

        ' 2013.07.04-全片解锁
        SpiNandUnlock(Report2.Md, False)

        ' 2013-06-25，增加 FileMode.OpenOrCreate，在Appender未创建，创保障Varify有效
        Dim fs As New FileStream(mOpt.BufferPath & "\Buffer0.buf", FileMode.OpenOrCreate, FileAccess.Write)
        ' Each block is written at its device byte offset, so a block's position in the file
        ' equals its address on the device.
        Try
            ' 2013.10.17，设置新参数
            CreateNewPar(0)

            ' 2013.06.29,地址可访问指定的用户控件区
            BeginBlock = 0
            EndBlock = SizeNandBlockSum - 1
            MaxLoopBlock = SizeNandBlockSum
            ' With AccessUserBlocks on, the range ends at UserBlockEnd. Since BeginBlock is 0,
            ' MaxLoopBlock becomes UserBlockEnd + 1, which scales both the progress and the
            ' reported rate.
            If mAppIni.AccessUserBlocks Then
                EndBlock = mAppIni.UserBlockEnd
                MaxLoopBlock = EndBlock - BeginBlock + 1

                ReportAlarm("访问用户数据区域: Block " & BeginBlock.ToString & " - " & EndBlock.ToString & ".", False)
            End If

            WholeCheckSum = 0

            For i = BeginBlock To EndBlock
                ' 2013.06.23，Z逻辑大调整
                J = CInt(((i - BeginBlock) * 100) / MaxLoopBlock)

                ' CInt rounds the percentage: block 511 of 1024 gives 49.9, which is reported as
                ' 50.
                If Prog0 <> J Then
                    Prog0 = J
                    Report2.Prog = J

                    Report()
                End If

                ' 读取一个Block
                ' 实时报告进度
                ' 2013.06.23，重要Error，SizeNandBlock * i 最后改为 i * SizeNandBlock,修正在文件大时循环读的问题

                sp = CLng(i) * SizeNandBlock

                ' A fresh buffer is allocated for each block read.
                ReDim SourceBuf(SizeNandBlock - 1)
                ' 保留2个数组,便于开发Limit指令
                Res = NandDriver.ReadNand(SourceBuf, sp, SizeNandBlock, SizeNandPage, ReadMode, Report2.Rmd)
                ' A cancel and a driver result other than 1 both stop the read, but only the
                ' failure path also clears Report2.Md. The message address is in bus words: byte
                ' offset &H20000 on a x16 device prints 10000h.
                If isCancel(Res, "ECM031") Then
                    ReportError("读取失败", "读取器件中断(ERA03), 在块 " & i.ToString & "(" & Hex(i) & "h), 地址 " & Hex(sp \ (BwNand \ 8)) & "h(x" & BwNand & ").")
                    fs.Flush()
                    fs.Close()
                    Return False
                End If

                If Res <> 1 Then
                    ReportError("读取失败", "读取器件失败(ERA04), 在块 " & i.ToString & "(" & Hex(i) & "h), 地址 " & Hex(sp \ (BwNand \ 8)) & "h(x" & BwNand & ").")
                    fs.Flush()
                    fs.Close()
                    Report2.Md = 0
                    Return False
                End If


                '获取所有缓冲数组缓冲区数据放入文件
                fs.Seek(sp, SeekOrigin.Begin)
                ' Flushing after each block keeps the file complete up to the last block read if a
                ' later block fails.
                fs.Write(SourceBuf, 0, SizeNandBlock)
                fs.Flush()

                ' 额外部分，包含在块的最后一段
                ' GD时的起始点

                Dim allZero As Boolean
                Dim allFF As Boolean
                Dim mixed As Boolean

                ' 2013 03.26检查区域
                allZero = False
                allFF = False
                mixed = False

                ' EVP41
                ' 按字节法检测一个区域，包括00/ff
                ' 不考虑异步的情况 2013.04.01
                For K = 0 To SizeNandBlock - 1
                    ' The scan leaves exactly one state. allZero means every byte is 00, allFF means
                    ' every byte is FF, and mixed is set by the first other byte or a mix of both,
                    ' which ends the scan.
                    If SourceBuf(K) = 0 Then
                        allZero = True
                        If allFF Then mixed = True
                    ElseIf SourceBuf(K) = 255 Then
                        allFF = True
                        If allZero Then mixed = True
                    Else
                        mixed = True
                    End If

                    If mixed Then
                        allZero = False
                        allFF = False
                        Exit For

                    End If
                Next
                ' The shortcut gives the same value as summing the bytes: an all-FF block of
                ' 131072 bytes sums to 131072 × 255 = 33,423,360, and an all-00 block sums to 0.
                WorkingChecksum = 0

                If CalcSum Then
                    If mixed Then
                        For K = 0 To SizeNandBlock - 1
                            WorkingChecksum += SourceBuf(K)
                        Next
                    ElseIf allZero Then
                        WorkingChecksum = 0
                    Else
                        WorkingChecksum = SizeNandBlock * 255
                    End If

                    ' WholeCheckSum is a Long, so the total over all blocks does not wrap at
                    ' Integer range.
                    WholeCheckSum += WorkingChecksum
                End If

                ' 保留数组，便于调试
                StartPosition(gp) = sp
                ' EndPosition holds the block index i, while StartPosition and AddrPosition both
                ' hold the byte offset.
                EndPosition(gp) = i

                AddrPosition(gp) = sp
                LengPosition(gp) = SizeNandBlock
                ChecksumPosition(gp) = WorkingChecksum

                ' 是否要记录到分区定义，区分文件，分片大小
                gp = gp + 1
                ' The arrays grow by one element per block, so after the loop each has gp + 1
                ' slots and the last slot is never filled.
                ReDim Preserve StartPosition(gp), EndPosition(gp), AddrPosition(gp), LengPosition(gp), ChecksumPosition(gp)
            Next
            fs.Close()

            If gp > 0 Then
                ' The first entry is the header (manufacturer, device, ReadNand, record count, hex
                ' total). Entries 1 to gp hold one hex record per block: offset, block index,
                ' offset, length and checksum.
                Dim info(gp) As String
                For K = 0 To gp - 1
                    info(K + 1) = Hex(StartPosition(K)) & "," & Hex(EndPosition(K)) & "," & Hex(AddrPosition(K)) & "," & Hex(LengPosition(K)) & "," & Hex(ChecksumPosition(K))
                Next

                info(0) = mDev.Manu & "," & mDev.Device & "," & "ReadNand" & "," & gp.ToString & "," & Hex(WholeCheckSum)

                IO.File.WriteAllLines(mOpt.BufferPath & "\Buffer0.par", info)
            End If

            ' The formatted total is stored in ChecksumValue(0) and also shown as an alarm.
            mOpt.ChecksumValue(0) = HexCheckSum(0, WholeCheckSum)
            ReportAlarm("缓冲区校验码 " & mOpt.ChecksumValue(0), False)

            ' The rate is whole megabytes (the integer \ truncates) divided by seconds since
            ' Report2.Times. For example, 1024 blocks of 131072 bytes is 128 MB, which over 16000
            ' ticks gives 8.00 MB/s; reads under 1 MB show 0.00.
            ReportSuccess("读取完成", "已读取器件数据共:" & MaxLoopBlock.ToString & "块, 速率:" & Format(CLng(SizeNandBlock) * MaxLoopBlock \ 1048576 / ((My.Computer.Clock.TickCount - Report2.Times) / 1000), "#0.00") & "MB/s")

            Return True
        Catch ex As Exception
            ' On an exception the partly written file is flushed and closed, Report2.Md is cleared
            ' and the exception text is raised as an alarm before the ERA00F error.
            If Not fs Is Nothing Then
                fs.Flush()
                fs.Close()
            End If
            Report2.Md = 0
            ReportAlarm(ex.ToString, False)
            ReportError(Lang("读取错误", "Read Error"), Lang("读取器件错误", "Read device error") & "(ERA00F)!")
            Return False
        End Try

    End Function

#End Region

End Class
