' Marks NAND blocks as bad on each selected adapter socket by erasing the block, programming it
' with zeros and reading it back to confirm the zeros stuck. WriteNandBadBlockMark handles one
' newly found bad block per socket and records it in BadBlockTable. WriteNandAllBadBlock later
' walks that table and re-marks every recorded block. Sockets are bit masks (bit i is socket i+1);
' a socket that fails any step is cleared from the working mask and from Report2.Md. When
' Report2.Md reaches zero, the whole operation fails.
Option Explicit On

Imports ModuleApp.AppIniStructure
Imports UP2013DLL.ClassDll
Imports UP2013Module.ModuleDLL
Imports GALNEVIA.ModuleCommon

Partial Class ClassFlash

    ''' <summary>
    ''' Marks block addrBlock(i) on each socket whose bit is set in smd Xor vmd. Sockets that pass
    ''' every check are OR-ed into rrmd, and the block is appended in hex to bbNew(i). Returns False
    ''' on cancel, on an exception, or when no socket remains in Report2.Md.
    ''' </summary>
    Private Function WriteNandBadBlockMark(ByVal ce As Integer, ByVal addrBlock() As Long, ByVal smd As Integer, ByVal vmd As Integer, ByRef rrmd As Integer, ByRef bbNew() As ArrayList) As Boolean
        Try
            Dim bw As Integer = mDev.BwNand(ce) '8/16
            Dim pageSize As Integer = CInt(mDev.SizeNandPage(ce)) '页大小
            Dim blockSize As Integer = CInt(mDev.SizeNandBlock(ce)) '块大小
            Dim blockSum As Integer = CInt(mDev.SizeNandBlockSum(ce)) '一片上的块数
            Dim mainSize As Integer = CInt(mDev.SizeNandMain(ce))
            Dim spareSize As Integer = CInt(mDev.SizeNandSpare(ce))

            ' pageSum is taken from the unadjusted sizes, so it stays correct after the spare is
            ' added below.
            Dim pageSum As Integer = blockSize \ pageSize
            ' Without a known spare size, 64 or 128 bytes are assumed. For example, main 2048 with
            ' pageSize 2048 and blockSize 131072 gives pageSum 64, then pageSize 2112 and
            ' blockSize 135168.
            If spareSize = 0 Then
                If mainSize >= 4096 Then : spareSize = 128
                Else : spareSize = 64 : End If
                pageSize = mainSize + spareSize
                blockSize = pageSize * pageSum
            End If
            ' buf is never filled, so the write below programs zeros over the whole block, main
            ' and spare alike.
            Dim buf(blockSize - 1) As Byte
            Dim buf2(blockSize - 1) As Byte
            Dim rBuf(64 - 1) As Byte
            Dim sBuf(64 - 1) As Byte
            Dim addrBad(mDev.Md - 1) As Long

            Dim md As Integer = smd Xor vmd
            SpiNandUnlock(md, False)

            Dim dd As Integer
            rrmd = 0
            For i As Integer = 0 To mDev.Md - 1 '按适配器插座扫描
                ' dd is socket i's single-bit mask, e.g. i=2 gives 4.
                dd = CInt(2 ^ i)
                If md And dd Then '当适配器插座有效
                    ' The shown address divides the byte address by bw\8, giving word addresses on
                    ' x16 parts. Block 3 with blockSize 135168 is byte 63000h, shown as
                    ' 31800h(x16).
                    ReportAlarm("适配器#" & (i + 1).ToString & ": 逐块校验错误, 标志新坏块 " & addrBlock(i).ToString & "(" & Hex(addrBlock(i)) & "h), 地址 " & Hex(addrBlock(i) * blockSize \ (bw \ 8)) & "h(x" & bw.ToString & ")...", False)
                    NandDriver.SetMd(dd)
                    NandDriver.op(20, 2 ^ ce)

                    ' The write takes the whole addrBad array, while the read below takes only
                    ' this socket's entry.
                    addrBad(i) = addrBlock(i) * blockSize '全片地址
                    Dim res As gRes
                    res = NandDriver.EraseNandBlock(CInt(addrBlock(i)), 1, blockSize, pageSize, dd, sBuf, rBuf)
                    If isCancel(res, "ECM024") Then Return False
                    res = NandDriver.WriteNand(buf, addrBad, blockSize, pageSize, dd, Report2.Rmd)
                    If isCancel(res, "ECM025") Then Return False
                    If res <> gRes.gResOK Or Report2.Rmd <> dd Then
                        ' Clearing a socket uses &HFF - dd, which assumes at most eight sockets.
                        ' For example, md=5 with dd=4 leaves md=1.
                        md = (md And (&HFF - dd))
                        Report2.Md = (Report2.Md And (&HFF - dd))
                        ReportError(i, "", "编程错误(EWB125), 在块 " & addrBlock(i).ToString & "(" & Hex(addrBlock(i)) & "h), 地址 " & Hex(addrBlock(i) * blockSize \ (bw \ 8)) & "h(x" & bw.ToString & ")")
                    Else
                        ' A fresh zero buffer per socket keeps an earlier socket's data from
                        ' leaking into this socket's check.
                        buf2 = New Byte(blockSize - 1) {}
                        res = NandDriver.ReadNand(buf2, addrBad(i), blockSize, pageSize, dd, Report2.Rmd)
                        If isCancel(res, "ECM026") Then Return False
                        If res <> gRes.gResOK Or Report2.Rmd <> dd Then
                            md = (md And (&HFF - dd))
                            Report2.Md = (Report2.Md And (&HFF - dd))
                            ReportError(i, "", "编程错误(EWB126), 在块 " & addrBlock(i).ToString & "(" & Hex(addrBlock(i)) & "h), 地址 " & Hex(addrBlock(i) * blockSize \ (bw \ 8)) & "h(x" & bw.ToString & ")")
                        Else
                            ' Pass 0 checks the main area of the first page, and pass 1 checks the
                            ' main area of the last page. Every byte must read back zero.
                            For c As Integer = 0 To 1
                                Dim l As Integer
                                Dim h As Integer
                                Dim x As Integer
                                If c = 0 Then : l = 0 : h = mainSize - 1
                                Else : l = blockSize - pageSize : h = l + mainSize - 1 : End If
                                For x = l To h
                                    If buf2(x) Then
                                        Exit For
                                    End If
                                Next
                                ' x ends at h+1 when the scan finds no nonzero byte, so x <= h
                                ' means a byte failed, and x is its offset.
                                If x <= h Then
                                    md = (md And (&HFF - dd))
                                    Report2.Md = (Report2.Md And (&HFF - dd))
                                    ReportError(i, "", "编程错误(EWB127), 在块 " & addrBlock(i).ToString & "(" & Hex(addrBlock(i)) & "h), 地址 " & Hex(addrBlock(i) * blockSize \ (bw \ 8)) & "h+" & Hex(x) & "h(x" & bw.ToString & ")")
                                End If
                            Next
                            ' The first two spare bytes of the first and last page must also read
                            ' zero, since that is where the bad-block marker sits.
                            For c As Integer = 0 To 1
                                Dim l As Integer
                                If c > 0 Then : l = blockSize - pageSize + mainSize
                                Else : l = mainSize : End If
                                If buf2(l) <> 0 Or buf2(l + 1) <> 0 Then
                                    md = (md And (&HFF - dd))
                                    Report2.Md = (Report2.Md And (&HFF - dd))
                                    ReportError(i, "", "编程错误(EWB128), 在块 " & addrBlock(i).ToString & "(" & Hex(addrBlock(i)) & "h), 地址 " & Hex(addrBlock(i) * blockSize \ (bw \ 8)) & "h+" & Hex(l) & "h(x" & bw.ToString & ")")
                                End If
                            Next

                            ' Only sockets that survived every check are reported in rrmd and
                            ' recorded as bad.
                            If md And dd Then
                                rrmd = rrmd Or dd
                                bbNew(i).Add(Hex(addrBlock(i)))
                                ' BadBlockTable holds blockSum entries per socket, so socket i's
                                ' block b is at i*blockSum+b.
                                BadBlockTable(i * blockSum + addrBlock(i)) = 1
                            End If
                        End If
                    End If
                End If
            Next


            ' A zero Report2.Md means every socket has been dropped, here or earlier.
            If Report2.Md = 0 Then
                ReportError("编程失败", "编程器件失败(EWB129)")
                Return False
            End If
            ' Unlocks again with the configured internal-ECC setting for the sockets still in md,
            ' after the raw write that ran with ECC off.
            SpiNandUnlock(md, mAppIni.IntEccEnable)
            Return True
        Catch ex As Exception
            ' Any exception drops all sockets, so later steps treat the device as failed.
            Report2.Md = 0
            ReportAlarm(ex.ToString, False)
            ReportError(Lang("编程错误", "Program Error"), Lang("编程器件错误(EWB100)", "Program device error(EWB100)"))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-marks every block recorded in BadBlockTable for the active sockets. Returns True straight
    ''' away when nothing is recorded. A socket is dropped if the read-back fails or its markers are
    ''' not zero.
    ''' </summary>
    Private Function WriteNandAllBadBlock() As Boolean
        Dim ce As Integer = 0
        Dim bw As Integer = mDev.BwNand(ce) '8/16
        Dim blockSize As Integer = CInt(mDev.SizeNandBlock(ce)) '块大小
        Dim pageSize As Integer = CInt(mDev.SizeNandPage(ce)) '页大小
        Dim mainSize As Integer = CInt(mDev.SizeNandMain(ce))
        Dim pageSum As Integer = blockSize \ pageSize
        Dim blockSum As Integer = mDev.SizeNandBlockSum(ce) '一片上的块数
        ' A zero spare size is taken as 128 bytes for main pages of 4096 or more, else 64, as in
        ' WriteNandBadBlockMark.
        If mDev.SizeNandSpare(ce) = 0 Then
            If mainSize >= 4096 Then : pageSize = pageSize + 128
            Else : pageSize = pageSize + 64 : End If
            blockSize = pageSize * pageSum
        End If

        ' ECC is off while the raw zero pattern, spare included, is written.
        SpiNandUnlock(Report2.Md, False)
        Dim addrBad(mDev.Md - 1) As Long

        Dim bd As Integer
        Dim dd As Integer
        bd = 0
        ' The first pass only counts marked blocks per socket into mBadBlocks and notes which
        ' sockets have any.
        For bLast As Integer = 0 To blockSum - 1
            For i As Integer = 0 To mDev.Md - 1 '按适配器插座扫描
                dd = CInt(2 ^ i)
                If (Report2.Md And dd) <> 0 AndAlso BadBlockTable(i * blockSum + bLast) > 0 Then
                    bd = bd Or dd
                    mBadBlocks(i) += 1
                End If
            Next
        Next
        ' With nothing to mark, only the ECC unlock is restored.
        If bd = 0 Then
            If mAppIni.IntEccEnable Then SpiNandUnlock(Report2.Md, True)
            Return True
        End If
        ReportStart(Lang("正在校验", "Programing"), "正在检测器件坏块" & CalcAdNo(Report2.Md, False) & " ...")
        ' Multiplication comes before \, and the unadjusted block size is used. With PulseNand 10
        ' and a 131072-byte block, this gives 1310720\20000 + 3000 = 3065.
        Dim adjustTimeout As Integer = CInt(mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + 3000)
        Dim re As gRes
        re = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, adjustTimeout)
        re = NandDriver.SetMd(Report2.Md)
        NandDriver.op(20, 1)
        Dim bufS As Byte() = New Byte(0 To 64 - 1) {}
        Dim bufR As Byte() = New Byte(0 To 64 - 1) {}
        ' buf00 stays all zero and is the pattern written to each bad block. buf01 receives the
        ' read-back and is reused across blocks.
        Dim buf00(0 To blockSize - 1) As Byte
        Dim buf01(0 To blockSize - 1) As Byte
        For bLast As Integer = 0 To blockSum - 1
            '顺序,防止多个适配器同时出现坏块
            bd = 0
            For i As Integer = 0 To mDev.Md - 1 '按适配器插座扫描
                dd = CInt(2 ^ i)
                If (Report2.Md And dd) <> 0 AndAlso BadBlockTable(i * blockSum + bLast) > 0 Then
                    bd = bd Or dd
                    ' Only this socket's entry of addrBad is updated. The write passes the whole
                    ' array and the read passes this entry.
                    addrBad(i) = CLng(bLast) * blockSize
                    ReportAlarm("适配器#" & (i + 1).ToString & ": 检测/标志坏块 " & bLast & "(" & Hex(bLast) & "h), 地址 " & Hex(CLng(bLast) * blockSize \ (bw \ 8)) & "h(x" & bw.ToString & ")", False)
                    NandDriver.SetMd(dd)
                    NandDriver.op(20, CInt(2 ^ ce))
                    re = NandDriver.EraseNandBlock(bLast, 1, blockSize, pageSize, dd, bufS, bufR)
                    ReportAlarmSdk("clsDll.EraseNandBlock(i=" & Hex(bLast) & "h, 1, blockSize=" & Hex(blockSize) & ", pageSize=" & Hex(pageSize) & ", dd=" & Hex00(dd) & ", bbTable, bbState)")
                    If isCancel(re, "ECM014") Then Return False

                    re = NandDriver.WriteNand(buf00, addrBad, blockSize, pageSize, dd, Report2.Rmd)
                    ReportAlarmSdk("clsDll.WriteNand(buf00=" & HexAll(buf00, 0, 8) & "h-" & HexAll(buf00, mainSize, 8) & "h, 1, addr=" & Hex(addrBad(i)) & ", blockSize=" & Hex(blockSize) & ", pageSize=" & Hex(pageSize) & ", dd=" & Hex00(dd) & ", Rmd=" & Hex00(Report2.Rmd))
                    If isCancel(re, "ECM015") Then Return False
                    re = NandDriver.ReadNand(buf01, addrBad(i), blockSize, pageSize, dd, Report2.Rmd)
                    ReportAlarmSdk("clsDll.WriteNand(buf=" & HexAll(buf01, 0, 8) & "h-" & HexAll(buf01, mainSize, 8) & "h, 1, addr=" & Hex(addrBad(i)) & ", blockSize=" & Hex(blockSize) & ", pageSize=" & Hex(pageSize) & ", dd=" & Hex00(dd) & ", Rmd=" & Hex00(Report2.Rmd))
                    If isCancel(re, "ECM016") Then Return False
                    ' This tests re as set by ReadNand, which replaces the WriteNand result.
                    If re <> gRes.gResOK Then '出错
                        Report2.Md = (Report2.Md And (&HFF - dd))
                        ReportError(i, "", "适配器#" & (i + 1).ToString & ": 检测/标志坏块错误(EBB03), 在块 " & bLast & "(" & Hex(bLast) & "h), 地址 " & Hex(CLng(bLast) * blockSize \ (bw \ 8)) & "h(x" & bw.ToString & ")")
                        If Report2.Md = 0 Then : ReportError("编程失败", "编程器件失败(EBB04)") : Return False : End If
                    End If
                    ' okFlag requires the first spare byte of two pages to read zero. bufM and
                    ' addrM keep the second of these for the error text.
                    Dim okFlag As Boolean = False
                    Dim addrM As Integer = mainSize
                    Dim bufM(1) As Byte
                    ' On DS35 parts from this maker, the markers are in pages 0 and 1. With
                    ' mainSize 2048 and pageSize 2112, the offsets are 2048 and 4160.
                    If UCase(mDev.Manu) = "DOSILICON" And InStr(mDev.Device, "DS35") > 0 Then
                        If buf01(mainSize) = 0 And buf01(mainSize + pageSize) = 0 Then
                            okFlag = True
                        End If
                        bufM(0) = buf01(mainSize)
                        bufM(1) = buf01(mainSize + pageSize)
                        addrM = mainSize + pageSize
                    Else
                        ' Otherwise the markers are in the first and last page. With 64 pages of
                        ' 2112 bytes, the second offset is 2048 + 2112*63 = 135104.
                        If buf01(mainSize) = 0 And buf01(mainSize + pageSize * (pageSum - 1)) = 0 Then
                            okFlag = True
                        End If
                        bufM(0) = buf01(mainSize)
                        bufM(1) = buf01(mainSize + pageSize * (pageSum - 1))
                        addrM = mainSize + pageSize * (pageSum - 1)
                    End If
                    ' A marker that is not zero drops the socket, and the run stops once none
                    ' remain.
                    If okFlag = False Then
                        Report2.Md = (Report2.Md And (&HFF - dd))
                        ReportError(i, "", "适配器#" & (i + 1).ToString & ": 标志坏块错误(EBB05), 在块 " & bLast & "(" & Hex(bLast) & "h), 地址 " & Hex(CLng(bLast) * blockSize \ (bw \ 8)) & "h(x" & bw.ToString & "), 0x" & Hex(addrM) & "=" & HexAll(bufM, 0, 2) & "h.")
                        If Report2.Md = 0 Then : ReportError("编程失败", "编程器件失败(EBB06)") : Return False : End If
                    End If
                End If
            Next
        Next
        ' Internal ECC is restored for the surviving sockets only when it is enabled in the
        ' settings.
        If mAppIni.IntEccEnable Then SpiNandUnlock(Report2.Md, True)
        Return True
    End Function
End Class
