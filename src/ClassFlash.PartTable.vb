' Bridges the programmer's on-disk buffer files (Buffer0.buf, Buffer1.buf and so on under
' mOpt.BufferPath, one per data area) and NAND or SPI NAND devices driven through NandDriver.
' Verification and the blank-block scan stream Buffer0 one block at a time, while clearing
' rewrites every area file in 8 MiB chunks. LoadPartTable fills the flat mPart array at six values
' per partition, either from a scan of Buffer0 or by parsing the partition file that sits one
' number past the last area. SPI helpers share mSpiReg, eight slots per device, so a register read
' must run before SpiNandLockReg writes those saved values back. Progress and results go out
' through Report2 and the Report* calls.
Imports System.Threading
Imports UP2013DLL
Imports System.IO
Imports UP2013Module
Partial Friend Class ClassFlash

    ''' <summary>
    ''' Builds a checksum line from the area name and sum, padded so columns line up. Example: area
    ''' name "XMain" with sum &amp;H1A2B under CheckSum32 gives "Main    : 00001A2B".
    ''' </summary>
    Private Function HexCheckSum(ByVal area As Integer, ByVal sum As Long) As String
        Dim tStr, sumStr As String
        Dim i As Integer
        tStr = gAreaName(area)
        ' Drops the first character of the area name, which this overload does not show; the
        ' Friend overload below keeps the full name.
        tStr = Right(tStr, tStr.Length - 1)
        ' Runs 8 - Length times, so a short name is right-padded with spaces to 8 characters, and
        ' a name of 8 or more is left as it is.
        For i = 0 To 7 - tStr.Length
            tStr = tStr & " "
        Next
        sumStr = Hex(sum)
        ' With the 32-bit algorithm the hex is left-padded to 8 digits. A value that already has
        ' more digits is not cut here, unlike in the Friend overload.
        If mOpt.ChecksumAlgo = "CheckSum32" Then
            For i = 0 To 7 - sumStr.Length
                sumStr = "0" & sumStr
            Next
        Else
            For i = 0 To 15 - sumStr.Length
                sumStr = "0" & sumStr
            Next
            ' Any other algorithm gets a 16-digit value split into two 8-digit groups. Example:
            ' &H123456789 becomes "00000001 23456789".
            sumStr = Mid(sumStr, 1, 8) & " " & Mid(sumStr, 9, 8)
        End If
        HexCheckSum = tStr & ": " & sumStr
        Exit Function
    End Function
    ''' <summary>
    ''' Compares Buffer0.buf against one device, block by block, via NandDriver.VerifyNand. Returns
    ''' True only if every block in range returns 1. Cancel and mismatch both close the file and
    ''' return False at the first failing block.
    ''' </summary>
    Private Function VerifyNandAllBlocks(ByVal SwapBitsOff As Boolean) As Boolean
        Dim OprBlock(), RamBlock() As Long
        Dim AddrFile As Long
        Dim ModeCount, AdIndex As Integer
        Dim i, j As Integer
        Dim nowStr As String
        Dim AllSize, AllMain, AllSpare, AllPage, AllBlock As Integer
        Dim Percent, PercentNow As Integer
        Dim ResultVal, StartBlock, EndBlock, AllBlockCount, EffectCount As Integer

        ReportStart("正在校验", "正在校验器件所有块 #" & mAppIni.AdNoOnce.ToString & " ...")
        ' Both arrays hold one slot per device position; only the slot at AdIndex is set below.
        ReDim OprBlock(mDev.Md - 1) : ReDim RamBlock(mDev.Md - 1)
        AddrFile = 0&
        AdIndex = mAppIni.AdNoOnce - 1
        ' Turns the 1-based device number into a one-hot device mask. Example: AdNoOnce = 3 gives
        ' AdIndex 2 and ModeCount 4.
        ModeCount = 2 ^ AdIndex
        j = 0
        AllSize = mDev.BwNand(j) : AllMain = mDev.SizeNandMain(j) : AllSpare = mDev.SizeNandSpare(j)
        AllPage = mDev.SizeNandPage(j) : AllBlock = mDev.SizeNandBlock(j) : AllBlockCount = mDev.SizeNandBlockSum(j)

        ' The third timeout scales with block size. Example: PulseNand 10 with a 131072-byte block
        ' gives 10 * 131072 \ 20000 + 3000 = 3065.
        ResultVal = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000)
        ResultVal = NandDriver.SetMd(ModeCount)
        If UCase(mDev.types) = "NAND" Then ResultVal = NandDriver.SelectCeNand(0)

        Dim SwBit As Integer = mAppIni.SwBit
        Dim SwByte As Integer = mAppIni.SwByte
        ' StopBySwapBits zeroes only the bit setting here; SwByte is still passed through
        ' unchanged.
        If mAppIni.StopBySwapBits Then
            SwBit = 0
        End If

        Dim FileBuf As New FileStream(mOpt.BufferPath & "\Buffer0.buf", FileMode.Open, FileAccess.Read, FileShare.Read)
        Try
            StartBlock = 0
            EndBlock = AllBlockCount - 1
            EffectCount = AllBlockCount
            ' When restricted to user blocks, only the end moves; StartBlock stays 0, so blocks 0
            ' through UserBlockEnd are verified.
            If mAppIni.AccessUserBlocks Then
                EndBlock = mAppIni.UserBlockEnd
                EffectCount = EndBlock - StartBlock + 1
            End If
            For i = StartBlock To EndBlock
                ' The percentage is relative to the first block in range and rounded into an
                ' Integer. Report is called only when the whole-percent value changes, which
                ' limits UI updates.
                Percent = ((i - StartBlock) * 100) / EffectCount
                If PercentNow <> Percent Then
                    PercentNow = Percent
                    Report2.Prog = Percent : Report()
                End If
                ' The file offset and the device address are the same byte address, block index
                ' times block size. Example: block 5 of 131072-byte blocks is at 655360.
                OprBlock(AdIndex) = i : RamBlock(AdIndex) = CLng(i) * AllBlock
                AddrFile = CLng(i) * AllBlock
                ResultVal = NandDriver.VerifyNand(FileBuf, AddrFile, RamBlock, AllBlock, AllPage, ModeCount, Report2.Rmd, SwBit, SwByte)
                ' Cancellation is checked before the result code, so a cancelled run is reported
                ' as an interruption rather than a mismatch.
                If isCancel(ResultVal, "ECM032") Then
                    ' The address is shown in bus-width units: the byte address is divided by
                    ' AllSize \ 8. For example, an x16 bus divides by 2.
                    ReportError("校验失败", "校验器件中断(EVA13), 在块 " & i.ToString & "(" & Hex(i) & "h), 地址 " & Hex(RamBlock(AdIndex) \ (AllSize \ 8)) & "h(x" & AllSize & ").")
                    FileBuf.Close() : Return False
                End If
                ' Any result other than 1 is treated as a mismatch. Clearing Report2.Md here marks
                ' the device as no longer active, which the cancel path above does not do.
                If ResultVal <> 1 Then
                    ReportError("校验失败", "校验器件失败(EVD014), 在块 " & i.ToString & "(" & Hex(i) & "h), 地址 " & Hex(AddrFile \ (AllSize \ 8)) & "h(x" & AllSize & ").")
                    FileBuf.Close() : Report2.Md = 0% : Return False
                End If
            Next
            FileBuf.Close()
            ' The rate is total MB verified divided by seconds elapsed since Report2.Times. So
            ' Report2.Times must be set before this runs, or the rate is meaningless.
            nowStr = ", 访问共:" & EffectCount.ToString & "块" & ", 速率:" & Format((CLng(AllBlock) * EffectCount \ 1048576) / ((My.Computer.Clock.TickCount - Report2.Times) / 1000.0!), "#0.00") & "MB/s"
            ReportSuccess(Lang("校验成功", "Verify success"), Lang("校验器件成功", "Verify device success.") & nowStr)
            Return True
        Catch exc As Exception
            If FileBuf IsNot Nothing Then FileBuf.Close()
            Report2.Md = 0 : ReportAlarm(exc.ToString, False)
            ReportError(Lang("校验错误", "Verify Error"), Lang("校验器件错误", "Verify device error") & "(EVA00F)!")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same layout as the private overload, but keeps the full area name. In 32-bit mode Right
    ''' keeps only the low 8 hex digits. Example: &amp;H123456789 shows as "23456789".
    ''' </summary>
    Friend Function HexCheckSum(ByVal area As Integer, ByVal sumVal As Long, Optional ByVal sum64 As Boolean = False) As String
        Dim tStr, sumStr As String
        Dim i As Integer
        tStr = gAreaName(area)
        For i = 0 To 7 - tStr.Length
            tStr = tStr & " "
        Next
        sumStr = Hex(sumVal)
        If sum64 = False Then
            For i = 0 To 7 - sumStr.Length
                sumStr = "0" & sumStr
            Next
            ' Right(…, 8) keeps only the last 8 digits. This matters when sumVal is negative or
            ' above 32 bits, since Hex of a Long can then be up to 16 digits.
            sumStr = Right(sumStr, 8)
        Else
            For i = 0 To 15 - sumStr.Length
                sumStr = "0" & sumStr
            Next
            sumStr = Mid(sumStr, 1, 8) & " " & Mid(sumStr, 9, 8)
        End If
        HexCheckSum = tStr & ": " & sumStr
        Exit Function
    End Function

    ''' <summary>
    ''' Reads a parallel NAND ID from device number adno. The first byte goes to idm and the next
    ''' four bytes are concatenated into idv. It always returns True; no byte is checked.
    ''' </summary>
    Private Function NandReadId(ByVal adno As Integer, ByRef idm As String, ByRef idv As String) As Boolean
        NandDriver.op(mOpr.ResetNand, 1&)                                                         '置复位信号
        ' The device is selected with a one-hot mask. Example: adno 2 gives mask 4.
        NandDriver.op(mOpr.Ad, CInt(2 ^ adno))                                                    '置当前器件地址
        NandDriver.op(mOpr.Data, 255)                                                             '复位器件
        Thread.Sleep(10)
        ' The ID command is sent only after the reset command and a 10 ms settle. The Wait op must
        ' precede the data reads so the bytes are valid.
        NandDriver.op(mOpr.Data, 144&)                                                            '读器件标识
        NandDriver.op(mOpr.Wait, 0&)
        ' Each read is masked to its low byte before formatting, so only 8 bits of each bus read
        ' are kept.
        idm = Hex00(NandDriver.Ip(mIpr.Data) And 255I) '@20000729
        idv = Hex00(NandDriver.Ip(mIpr.Data) And 255)
        idv = idv & Hex00(NandDriver.Ip(mIpr.Data) And 255) '@20000729
        idv = idv & Hex00(NandDriver.Ip(mIpr.Data) And 255) '@20000729
        idv = idv & Hex00(NandDriver.Ip(mIpr.Data) And 255) '@20000729
        NandDriver.op(mOpr.Data, 255)                                                             '复位器件
        Thread.Sleep(10)
        Return True
    End Function
    ''' <summary>
    ''' Sets up mPart and the blank-block map for the chosen bad-block mode. The first partition
    ''' always starts from the user block range in mAppIni. Only the scan or parse paths below can
    ''' replace or refine it.
    ''' </summary>
    Private Function LoadPartTable() As Boolean
        ' Six integers per partition. Entries 0–1 are start and end, 2 is the count to process, 3
        ' is the accessible length, 4 is the bad-block limit, and 5 is the current block, which
        ' starts at the start block.
        ReDim mPart(mPartCount * 6 - 1)
        mPart(0) = mAppIni.UserBlockStart
        mPart(1) = mAppIni.UserBlockEnd
        mPart(2) = mAppIni.UserBlockEnd - mAppIni.UserBlockStart + 1
        mPart(3) = mPart(1) - mPart(0) + 1 'User Can access this length.
        mPart(4) = mAppIni.BadBlockMaxCound
        mPart(5) = mPart(0)
        Dim rstr, reStr As String : rstr = "" : reStr = ""
        mDBT_Count = 0
        ReDim mDBT_FF(mDev.SizeNandBlockSum(0) - 1)
        ' Skip mode scans the buffer only when the operation name does not contain "Read". Reading
        ' fills the buffer rather than consuming it, so a scan would be pointless.
        If mAppIni.SkipBadBlockMode = gBadBlockMode.Skip And InStr(Report2.OperByUpMain, "Read") <= 0 Then
            rstr = Lang("扫描缓冲区", "Scan Buffer")
            ReportStart(rstr, "已选择[坏块管理模式=Skip Bad Block (跳过坏块)], 扫描缓冲区数据...")
            If Not GetUbaInfoByScanBuffer(mDBT_FF, mPart) Then
                Return False
            End If
        ElseIf mAppIni.SkipBadBlockMode = gBadBlockMode.Hardcopy Or mAppIni.SkipBadBlockMode = gBadBlockMode.Skip Then
            Return True
        Else
            rstr = Lang("解析分区表", "Load Part")
            ReportStart(rstr, Lang("已选择[坏块管理模式=Partition (分区内跳过坏块)], 解析分区表信息...", "Load Partition Table information. "))
            ' Any other mode is treated as partition mode. GetPartTableByNormal replaces mPart
            ' entirely, and its error text is shown as given.
            If GetPartTableByNormal(reStr, mPart) = False Then
                Report2.Md = 0 : ReportError(Lang("解析错误", "Load failure"), reStr) : Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Parses the partition file into 16-byte records. Each record holds the start block, end block
    ''' and processed-block count as 32-bit integers in the machine's byte order. Each partition is
    ''' written into part at a stride of mPartLen.
    ''' </summary>
    Friend Function GetPartTableByNormal(ByRef reStr As String, ByRef part() As Integer) As Boolean '20091127
        Dim tmpFilePath As String
        Dim PartFileLen As Long
        Dim ptb() As Byte
        Dim starta, enda, availa, percenta, sparea As Long
        Dim b, c As Integer
        Dim partStartList, partEndList, partPercentList, partAvailList, partSpareList, DBT_FF3 As ArrayList
        Dim i, j, n, m As Integer
        Try
            Dim partBufferNo As Integer = mDev.SizeNand.Length
            ' The partition table lives in the buffer file numbered one past the last data area;
            ' with two areas (Buffer0, Buffer1) it is Buffer2.buf.
            tmpFilePath = mOpt.BufferPath & "\Buffer" & partBufferNo.ToString & ".buf"
            If File.Exists(tmpFilePath) = False Then
                reStr = Lang("文件不存在(EPT01)! 请打开有效的分区表文件... ", "The file does not exist(EPT01). Please open a valid Partition Table file. ")
                Return False
            End If
            Dim PartFileInfo As New System.IO.FileInfo(tmpFilePath) : PartFileLen = PartFileInfo.Length
            ' The allowed size of 16 to 2048 bytes means 1 to 128 records. A length that is not a
            ' multiple of 16 can make the inner loops index past the array end. That lands in the
            ' Catch and is reported as EPT00 unless an end record comes first.
            If PartFileLen < 16 OrElse PartFileLen > 2048 Then
                reStr = Lang("文件大小不正确(EPT02)! 请打开有效的分区表文件... ", "The file size is not correct(EPT02). Please open a valid Partition Table file. ")
                Return False
            End If
            ReDim ptb(0) : ptb = My.Computer.FileSystem.ReadAllBytes(tmpFilePath)
            partStartList = New ArrayList : partEndList = New ArrayList : partPercentList = New ArrayList : partAvailList = New ArrayList : partSpareList = New ArrayList : DBT_FF3 = New ArrayList
            j = mDev.SizeNandBlockSum(0) - 1
            ' A record whose first 12 bytes are all FFh, or whose 16 bytes are all zero, ends the
            ' table. Any later records are ignored.
            For i = 0 To ptb.Length - 1 Step 16
                n = 0
                ' n counts leading FFh bytes and stops at the first other byte, so n > 11 means
                ' all 12 bytes were FFh.
                For m = 0 To 11
                    If ptb(i + m) <> 255 Then Exit For
                    n = n + 1
                Next
                If n > 11 Then Exit For
                n = 0
                ' The zero test covers all 16 bytes. A record with zeros in its first 12 bytes but
                ' nonzero trailing bytes is still parsed, as a partition starting at block 0.
                For m = 0 To 15
                    If ptb(i + m) <> 0 Then Exit For
                    n = n + 1
                Next
                If n > 15 Then Exit For
                ' Bytes 12–15 are not read beyond the terminator test.
                starta = BitConverter.ToInt32(ptb, i)
                enda = BitConverter.ToInt32(ptb, i + 4)
                percenta = BitConverter.ToInt32(ptb, i + 8)
                availa = enda - starta + 1
                sparea = availa - percenta
                ' Rejects the whole file on the first bad record. Example: start 10h, end 1Fh,
                ' count 0Ch is valid, giving 16 available blocks and 4 spare, as long as 1Fh does
                ' not exceed the last block index j.
                If starta > enda Or percenta > availa Or enda > j Or starta > j Then
                    reStr = Lang("分区表数据格式不正确(EPT03)! 请打开有效的分区表文件... ", "The Partition Table data format is not correct(EPT03). Please open a valid Partition Table file. ")
                    reStr = reStr & vbCrLf & "  (" & Hex(starta) & " - " & Hex(enda) & " = " & Hex(availa) & " * " & Hex(percenta) & " # " & Hex(j) & ")"
                    Return False
                End If
                partStartList.Add(starta) : partEndList.Add(enda) : partPercentList.Add(percenta) : partAvailList.Add(availa) : partSpareList.Add(sparea)
            Next
            If partStartList.Count = 0 Then
                reStr = Lang("分区表数据格式不正确(EPT04)! 请打开有效的分区表文件... ", "The Partition Table data format is not correct(EPT04). Please open a valid Partition Table file. ")
                Return False
            End If
            c = partStartList.Count
            ' The table is resized to fit exactly the parsed partitions, replacing whatever the
            ' caller passed in, such as mPart from LoadPartTable.
            ReDim part(c * mPartLen - 1)
            For b = 0 To partStartList.Count - 1
                part(b * mPartLen) = partStartList(b)
                part(1 + b * mPartLen) = partEndList(b)
                part(2 + b * mPartLen) = partPercentList(b)
                part(3 + b * mPartLen) = partAvailList(b)
                part(4 + b * mPartLen) = partSpareList(b)
                part(5 + b * mPartLen) = partStartList(b)
                If b = 0 Then
                    Report2.Info = "        Partition Num: Start Block -End Block *Process Blocks #Spare Blocks. (Hex)"
                    If Report2.MassMode Then Report2.Log = Report2.Info Else Report2.Log = ""
                    Report2.Color = ModuleDLL.gColor.BLUE : Report()
                End If
                Report2.Info = "        Partition #" & AddPre00((b + 1).ToString) & ": " & Hex(part(b * mPartLen)) & " -" & Hex(part(1 + b * mPartLen)) & " *" & Hex(part(2 + b * mPartLen)) & " #" & Hex(part(4 + b * mPartLen)) & "."
                If Report2.MassMode Then Report2.Log = Report2.Info Else Report2.Log = ""
                Report2.Color = ModuleDLL.gColor.BLUE : Report()
            Next
            Return True
        Catch ex As Exception
            Report2.Md = 0
            reStr = Lang("打开分区表文件错误(EPT00)!  ", "Load the Partition Table file error(EPT00). ")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Marks every block of Buffer0 as holding data (0) or being all FFh (1) and counts the data
    ''' blocks into mDBT_Count. It then shrinks partTable(2) so processing stops at the last data
    ''' block in the user range.
    ''' </summary>
    Friend Function GetUbaInfoByScanBuffer(ByRef dbt_ff() As Integer, ByRef partTable() As Integer) As Boolean 'dbt_ff 0: has data, 1: all 0xFF.
        Dim i, j, k, bc, bc0 As Integer
        Dim FileBuf As New FileStream(mOpt.BufferPath & "\Buffer0.buf", FileMode.Open, FileAccess.Read, FileShare.Read)
        Try
            Dim SwBit As Integer = mAppIni.SwBit
            Dim SwByte As Integer = mAppIni.SwByte
            ' Unlike verify, stopping on swap bits here zeroes both the bit and the byte setting.
            If mAppIni.StopBySwapBits Then SwBit = 0 : SwByte = 0

            Dim AllSize, AllPage, AllBlock, AllBlockCount As Integer
            Dim nowProg As Integer : nowProg = 0
            Dim nowAddr As Long

            j = 0
            AllSize = mDev.BwNand(j) : AllPage = mDev.SizeNandPage(j) : AllBlock = mDev.SizeNandBlock(j) : AllBlockCount = mDev.SizeNandBlockSum(j)

            Dim datas(AllBlock - 1) As Byte
            Array.Clear(datas, 0, AllBlock)
            ReDim dbt_ff(AllBlockCount - 1)
            Array.Clear(dbt_ff, 0, AllBlockCount)

            bc = 0
            ' Reads one block at a time into a single reused array, so memory stays at one block
            ' regardless of device size.
            For k = 0 To AllBlockCount - 1
                nowProg = k * 100 / AllBlockCount
                If nowProg > 100 Then nowProg = 100
                If bc0 <> nowProg Then
                    bc0 = nowProg
                    Report2.Prog = nowProg : Report()
                End If
                If isCancel(ModuleDLL.gRes.E_CHECKSUM_ERROR, "ECM000") Then FileBuf.Close() : Return False
                nowAddr = CLng(k) * AllBlock
                FileBuf.Seek(nowAddr, SeekOrigin.Begin)
                FileBuf.Read(datas, 0, AllBlock)
                ' Stops at the first non-FFh byte, so i < AllBlock means the block has data. If
                ' the loop finishes, i equals AllBlock and the block is blank.
                For i = 0 To AllBlock - 1
                    If datas(i) <> 255 Then Exit For
                Next
                If i < AllBlock Then
                    dbt_ff(k) = 0 : bc = bc + 1
                Else
                    dbt_ff(k) = 1
                End If
            Next
            FileBuf.Close()
            mDBT_Count = bc

            Dim PtEnd As Integer = -1
            ' Walks down from the user end block to the start block and stops at the first
            ' non-blank block. Example: start 0, end 99, last data at block 41 gives partTable(2)
            ' = 42 and PtEnd = 41.
            For k = partTable(1) To partTable(0) Step -1
                If dbt_ff(k) <> 1 Then
                    partTable(2) = k - partTable(0) + 1
                    PtEnd = partTable(0) + partTable(2) - 1
                    Exit For
                End If
            Next
            If PtEnd >= 0 Then
                ReportSuccess(Lang("扫描完成", "Scan success"), Lang("检测到 [用户数据块区域]有效数据块数目 " & bc & ", 末块为 ", "Scanned buffer success. The last actual data block of User Block Area is block ") & PtEnd.ToString & "(" & Hex(PtEnd) & "h)")
            Else
                ' If the whole user range is blank, partTable(2) is left unchanged and
                ' WriteBlankBlock is forced on, so later programming covers all blocks.
                mAppIni.WriteBlankBlock = True
                ReportSuccess(Lang("扫描完成", "Scan success"), Lang("检测到 [用户数据块区域] 均为空白块, 默认编程所有块", "Scanned buffer success. All User Block Area are blank block. "))
            End If
            Return True
        Catch ex As Exception
            If FileBuf IsNot Nothing Then FileBuf.Close()
            Report2.Md = 0
            ReportError(Lang("扫描错误", "Scan error"), Lang("扫描缓冲区错误(E301)!", "Scan buffer error."))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Recreates every area's buffer file at the device area size, filled with clearValue. It stops
    ''' with False on a disk-space failure or a cancel between areas.
    ''' </summary>
    Friend Function ClearBuffer(ByVal clearValue As Byte) As Boolean
        Dim FileOut As FileStream
        Dim nowSize, SrcDestSize As Long
        Dim open As Integer
        Dim tStr As String
        ReportOnceStart(Lang("清空缓冲区", "Clearing"), Lang("清空缓冲区...", "Clear buffer for empty."))
        Report2.Times = My.Computer.Clock.TickCount : mCancel = False
        mCancel = False : Dim RateMB As Long : RateMB = 0&
        Dim TickNow As Single : TickNow = My.Computer.Clock.TickCount

        tStr = ""
        Dim SrcSizeAdd0(mDev.SizeNand.Length - 1) As Long
        ' Copies the area sizes first, so each file's length comes from mDev.SizeNand at the start
        ' of the clear.
        For open = 0 To mDev.SizeNand.Length - 1 : SrcSizeAdd0(open) = mDev.SizeNand(open) : Next
        For open = 0 To mDev.SizeNand.Length - 1
            SrcDestSize = SrcSizeAdd0(open)
            FileOut = New FileStream(mOpt.BufferPath & "\Buffer" & open.ToString & ".buf", FileMode.OpenOrCreate, FileAccess.Write)
            Try
                ' Truncating to zero before setting the full length discards old content. A
                ' SetLength failure is treated as insufficient disk space and aborts the whole
                ' clear.
                FileOut.SetLength(0&) : FileOut.SetLength(SrcDestSize)
            Catch exc As Exception
                FileOut.Flush() : FileOut.Close()
                tStr = "清空错误在缓冲区 " & gAreaName(open) & ". [EF102] " & vbCrLf & Lang("检测到当前磁盘空间不足！ " & vbCrLf & "请先确认磁盘空间大于 ", "There is insufficient space on the disk." & vbCrLf & "Please confirm the disk space is greater than ") & SrcDestSize & " Bytes.  "
                ReportError("清空错误", tStr) : MsgBox(tStr, MsgBoxStyle.Exclamation, "Exclamation: [EF102]")
                Report2.Md = 0 : Return False
            End Try
            ' Fills the whole file, offsets 0 to size-1, in 8 MiB (8388608-byte) chunks. The
            ' checksum FillArea returns lands in nowSize.
            FillArea(FileOut, 8388608, SrcDestSize, 0, SrcDestSize - 1, clearValue, nowSize)
            FileOut.Flush() : FileOut.Close()
            ' Cancellation is honoured only after the current area is flushed and closed. Earlier
            ' areas stay cleared and ReportOnceEnd is not called.
            If mCancel Then
                Return False
            End If
        Next
        ReportOnceEnd("")
        ReportSuccess(Lang("清空完成", "Cleared"), Lang("已清空缓冲区为 " & Hex00(clearValue) & "h", "Already cleared buffer to " & Hex00(clearValue) & "h for all area."))
        Return True
    End Function
    ''' <summary>
    ''' Writes fillByte over [startAddr, endAddr] in blockSize chunks. checkSum is the byte sum,
    ''' which is just count times fillByte. It returns False only when mCancel is set.
    ''' </summary>
    Private Function FillArea(ByVal fw As System.IO.FileStream, ByVal blockSize As Integer, ByVal bufferSize As Long, _
                              ByVal startAddr As Long, ByVal endAddr As Long, ByVal fillByte As Integer, ByRef checkSum As Long) As Boolean
        Dim data() As Byte
        ReDim data(blockSize - 1)
        Dim Percent As Integer = 0%
        Dim PercentNow As Integer
        Dim AreaAddr As Long
        Dim i As Integer
        For i = 0 To data.Length - 1
            data(i) = fillByte
        Next
        ' Example: 4096 bytes of FFh give 4096 * 255 = 1044480.
        checkSum = (endAddr - startAddr + 1) * fillByte
        For AreaAddr = startAddr To endAddr Step blockSize
            If mCancel Then Return False
            ' Shortens only the final chunk to end exactly at endAddr. The For step was fixed when
            ' the loop began, so changing blockSize here does not change the stride.
            If AreaAddr + blockSize > endAddr Then blockSize = endAddr - AreaAddr + 1
            fw.Seek(AreaAddr, SeekOrigin.Begin)
            fw.Write(data, 0, blockSize)
            Percent = AreaAddr * 100 / bufferSize
            If PercentNow <> Percent Then PercentNow = Percent : Report2.Prog = Percent : Report()
        Next
        Return True
    End Function
    ''' <summary>
    ''' Reads an SPI NAND ID. The chip-select is pulsed with a 1 ms low, then 9Fh is sent, one byte
    ''' is discarded, and then three bytes are read: manufacturer into idm and two bytes into idv.
    ''' </summary>
    Private Function SpiNandReadId_w9Fr00r3B(ByVal adno As Integer, ByRef idm As String, ByRef idv As String) As Boolean
        NandDriver.op(mOpr.Reset, 1)                                                              '置复位信号
        NandDriver.op(mOpr.Ad, CInt(2 ^ adno))                                                    '置当前器件地址
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位
        NandDriver.op(mOpr.Data, 255)                                                             '无效数据
        NandDriver.op(mOpr.Reset, 1)                                                              '一定时间低,复位器件!!
        Thread.Sleep(1)
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位器件
        NandDriver.op(mOpr.Data, 159) '9f)                                                       '取识码
        ' This first read is thrown away, so the ID bytes start one byte later.
        NandDriver.Ip(mIpr.Data)
        idm = Hex00(NandDriver.Ip(mIpr.Data) And 255I)
        idv = Hex00(NandDriver.Ip(mIpr.Data) And 255I)
        idv = idv & Hex00(NandDriver.Ip(mIpr.Data) And 255I)
        NandDriver.op(mOpr.Reset, 1)                                                              '不复位器件
        NandDriver.op(mOpr.Data, 255)
        Thread.Sleep(10)
        Return True
    End Function
    ''' <summary>
    ''' Reads a 3-byte SPI NAND ID without the discarded byte. It then reads registers A0h, B0h and
    ''' C0h with 05h into mSpiReg slots 0–2 of this device. That saves the values SpiNandLockReg
    ''' later restores.
    ''' </summary>
    Private Function SpiNandReadId_w9Fw00r3B(ByVal adno As Integer, ByRef idm As String, ByRef idv As String) As Boolean '20100702 test
        NandDriver.op(mOpr.Reset, 1)                                                              '置复位信号
        NandDriver.op(mOpr.Ad, CInt(2 ^ adno))                                                    '置当前器件地址
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位
        NandDriver.op(mOpr.Data, 255)                                                             '无效数据
        NandDriver.op(mOpr.Reset, 1)                                                              '一定时间低,复位器件!!
        Thread.Sleep(1)
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位器件
        NandDriver.op(mOpr.Data, &H9F) '9f)                                                       '取识码
        NandDriver.op(mOpr.Wait, 0)
        idm = Hex00(NandDriver.Ip(mIpr.Data) And 255I) : idv = Hex00(NandDriver.Ip(mIpr.Data) And 255I) : idv = idv & Hex00(NandDriver.Ip(mIpr.Data) And 255I)
        NandDriver.op(mOpr.Reset, 1)
        NandDriver.op(mOpr.Reset, 0)
        ' Each register read is framed by its own Reset 1/0 pulse. The register address goes
        ' through the Wait op before the value is read.
        NandDriver.op(mOpr.Data, 5)   '0x05,0xa0 Configuration Register Read.
        NandDriver.op(mOpr.Wait, 160)
        mSpiReg(8 * adno + 0) = NandDriver.Ip(mIpr.Data) And 255I '返回值1
        NandDriver.op(mOpr.Reset, 1)
        NandDriver.op(mOpr.Reset, 0)
        NandDriver.op(mOpr.Data, 5)   '0x05,0xb0
        NandDriver.op(mOpr.Wait, 176)
        mSpiReg(8 * adno + 1) = NandDriver.Ip(mIpr.Data) And 255I '返回值1
        NandDriver.op(mOpr.Reset, 1)
        NandDriver.op(mOpr.Reset, 0)
        NandDriver.op(mOpr.Data, 5)        '0x05,0xc0
        NandDriver.op(mOpr.Wait, 192)
        mSpiReg(8 * adno + 2) = NandDriver.Ip(mIpr.Data) And 255I '返回值1
        NandDriver.op(mOpr.Reset, 1)                                                              '不复位器件
        NandDriver.op(mOpr.Data, 255)
        Thread.Sleep(10)
        Return True
    End Function
    Private Function SpiNandReadId_w9Fr3B(ByVal adno As Integer, ByRef idm As String, ByRef idv As String) As Boolean '20100702 test
        NandDriver.op(mOpr.Reset, 1)                                                              '置复位信号
        NandDriver.op(mOpr.Ad, CInt(2 ^ adno))                                                    '置当前器件地址
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位
        NandDriver.op(mOpr.Data, 255)                                                             '无效数据
        NandDriver.op(mOpr.Reset, 1)                                                              '一定时间低,复位器件!!
        Thread.Sleep(1)
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位器件
        NandDriver.op(mOpr.Data, 6) '06)                                                        '置WEL
        NandDriver.op(mOpr.Reset, 1)                                                              '一定时间低,复位器件!!
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位器件
        NandDriver.op(mOpr.Data, 159) '&H9F 发送RDID
        idm = Hex00(NandDriver.Ip(mIpr.Data) And 255I)
        idv = Hex00(NandDriver.Ip(mIpr.Data) And 255I)
        idv = idv & Hex00(NandDriver.Ip(mIpr.Data) And 255I)
        idv = idv & Hex00(NandDriver.Ip(mIpr.Data) And 255I)
        NandDriver.op(mOpr.Reset, 1)                                                              '不复位器件
        Return True
    End Function
    ''' <summary>
    ''' For every device whose bit is set in Report2.Md, writes the saved mSpiReg slots 0 and 1 back
    ''' to registers A0h and B0h. Each write is preceded by 06h. The slots must first be filled by
    ''' SpiNandReadSreg or SpiNandReadId_w9Fw00r3B, or stale values are written.
    ''' </summary>
    Private Function SpiNandLockReg() As Boolean
        Dim i, tSmd As Integer
        For i = 0 To mDev.Md - 1
            tSmd = CInt(2 ^ i)
            ' Md is a bitmask of present devices. Example: Md = 5 processes devices 0 and 2.
            If (Report2.Md And tSmd) Then                                                           '如果存在
                NandDriver.op(mOpr.Reset, 1)                                                          '置复位信号
                NandDriver.op(mOpr.Ad, tSmd)                                                          '置当前器件地址
                NandDriver.op(mOpr.Reset, 0)                                                          '不复位
                NandDriver.op(mOpr.Data, 255)                                                         '无效数据
                NandDriver.op(mOpr.Reset, 1)                                                          '一定时间低,复位器件!!
                Thread.Sleep(10)
                NandDriver.op(mOpr.Reset, 0)                                                          '不复位器件
                NandDriver.op(mOpr.Data, 6) '06)                                                    '置WEL
                NandDriver.op(mOpr.Reset, 1)                                                          '一定时间低,复位器件!!
                NandDriver.op(mOpr.Reset, 0)                                                          '不复位器件
                NandDriver.op(mOpr.Data, 31)                                                          '回写0x1f
                NandDriver.op(mOpr.Data, 160)
                ' Writes back the A0h value saved at slot 8*i. The 20 ms pause that follows lets
                ' the first write finish before the second write enable.
                NandDriver.op(mOpr.Data, mSpiReg(8 * i + 0))
                NandDriver.op(mOpr.Reset, 1)                                                          '不复位器件
                Thread.Sleep(20)
                NandDriver.op(mOpr.Reset, 0)                                                          '不复位器件
                NandDriver.op(mOpr.Data, 6) '06)                                                    '置WEL
                NandDriver.op(mOpr.Reset, 1)                                                          '一定时间低,复位器件!!
                NandDriver.op(mOpr.Reset, 0)                                                          '不复位器件
                NandDriver.op(mOpr.Data, 31)                                                          '回写0x1f
                NandDriver.op(mOpr.Data, 176)
                NandDriver.op(mOpr.Data, mSpiReg(8 * i + 1))
                NandDriver.op(mOpr.Reset, 1)                                                          '不复位器件
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Dispatches on substrings of the application name, taking the first match in the order shown;
    ''' anything unmatched falls to ECCB019. Device types other than SPINAND return True without
    ''' touching hardware.
    ''' </summary>
    Private Function SpiNandUnlock(ByVal smd As Integer, ByVal eccEnable As Boolean) As Boolean
        Dim resB As Boolean = False
        If UCase(mDev.types) = "SPINAND" Then
            ' Order matters: an application name containing several of these tags is handled by
            ' the earliest one tested.
            If InStr(UCase(gcAppName), "SPINAND_ECC90") > 0 Then
                resB = SpiNandUnlock_ECC9010(smd, eccEnable)
            ElseIf InStr(UCase(gcAppName), "SPINAND_ECCB001") > 0 Then
                resB = SpiNandUnlock_ECCB001(smd, eccEnable)
            ElseIf InStr(UCase(gcAppName), "SPINAND_ECCB011") > 0 Then
                resB = SpiNandUnlock_ECCB011(smd, eccEnable)
            ElseIf InStr(UCase(gcAppName), "SPINAND_ECCB008") > 0 Then
                resB = SpiNandUnlock_ECCB008(smd, eccEnable)
            Else
                resB = SpiNandUnlock_ECCB019(smd, eccEnable, False)
            End If
        Else : resB = True
        End If
        Return resB
    End Function
    ''' <summary>
    ''' Reads registers A0h, B0h and C0h of device d into mSpiReg slots 8*d+0 to +2, using one read
    ''' command per register.
    ''' </summary>
    Private Function SpiNandReadSreg(ByVal d As Integer) As Boolean
        NandDriver.op(mOpr.Reset, 1)                '置复位信号
        NandDriver.op(mOpr.Ad, CInt(2 ^ d))                                                    '置当前器件地址
        Dim stat As Byte : stat = 5
        ' The read command switches from 5 to 15 only when mDev.Manu equals that exact string.
        If mDev.Manu = "DOSILICON" Then stat = 15
        NandDriver.op(mOpr.Reset, 0)                '不复位
        NandDriver.op(mOpr.Data, stat)   'stat,0xa0 Configuration Register Read.
        NandDriver.op(mOpr.Wait, 160)
        mSpiReg(8 * d + 0) = NandDriver.Ip(mIpr.Data) And 255I '返回值1
        NandDriver.op(mOpr.Reset, 1)
        NandDriver.op(mOpr.Reset, 0)
        NandDriver.op(mOpr.Data, stat)   'stat,0xb0
        NandDriver.op(mOpr.Wait, 176)
        mSpiReg(8 * d + 1) = NandDriver.Ip(mIpr.Data) And 255I '返回值1
        NandDriver.op(mOpr.Reset, 1)
        NandDriver.op(mOpr.Reset, 0)
        NandDriver.op(mOpr.Data, stat)        'stat,0xc0
        NandDriver.op(mOpr.Wait, 192)
        mSpiReg(8 * d + 2) = NandDriver.Ip(mIpr.Data) And 255I '返回值1
        NandDriver.op(mOpr.Reset, 1)
        Return True
    End Function
    ''' <summary>
    ''' Writes 0 to register A0h, then writes B0h with a value chosen by eccEn. Each write is
    ''' preceded by 06h and separated by a 20 ms pause.
    ''' </summary>
    Private Function SpiNandUnlock_ECCB019(ByVal smd As Integer, ByVal eccEn As Boolean, Optional ByVal otp As Boolean = False) As Boolean
        NandDriver.op(mOpr.Reset, 1)                                                              '置复位信号
        NandDriver.op(mOpr.Ad, smd)                                                               '置当前器件地址
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位
        NandDriver.op(mOpr.Data, 255)                                                             '无效数据
        NandDriver.op(mOpr.Reset, 1)                                                              '一定时间低,复位器件!!
        Thread.Sleep(10)
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位器件
        NandDriver.op(mOpr.Data, 6) '06)                                                        '置WEL
        NandDriver.op(mOpr.Reset, 1)                                                              '一定时间低,复位器件!!
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位器件
        NandDriver.op(mOpr.Data, 31)                                                              '回写0x1f
        NandDriver.op(mOpr.Data, 160)
        ' A0h receives 0 regardless of its previous value; the saved copy in mSpiReg is untouched,
        ' so SpiNandLockReg can restore it.
        NandDriver.op(mOpr.Data, 0)
        NandDriver.op(mOpr.Reset, 1)                                                              '不复位器件
        Thread.Sleep(20)
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位器件
        NandDriver.op(mOpr.Data, 6) '06)                                                        '置WEL
        NandDriver.op(mOpr.Reset, 1)                                                              '一定时间低,复位器件!!
        NandDriver.op(mOpr.Reset, 0)                                                              '不复位器件
        NandDriver.op(mOpr.Data, 31)                                                              '回写0x1f
        NandDriver.op(mOpr.Data, 176)
        ' eccEn picks between the two B0h values 25 and 9, which differ only in bit 4 (25 - 9 =
        ' 16).
        If eccEn Then
            NandDriver.op(mOpr.Data, 25)
        Else
            NandDriver.op(mOpr.Data, 9)
        End If
        NandDriver.op(mOpr.Reset, 1)                                                              '不复位器件
        Return True
    End Function
End Class
