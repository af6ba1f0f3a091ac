Option Strict Off
Option Explicit On
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.IO.Ports
Imports System.Math
Partial Friend Class ClassFlash

    '本函数不占线程
    Private Function WriteNand(ByVal verifyByBlock As Boolean, ByVal AccessUserBlocks As Boolean) As Boolean
        Dim ce As Integer = 0
        Dim BwNand As Integer = mDev.BwNand(ce)
        Dim SizeNandMain As Integer = mDev.SizeNandMain(ce)
        Dim SizeNandSpare As Integer = mDev.SizeNandSpare(ce)
        Dim SizeNandPage As Integer = mDev.SizeNandPage(ce)
        Dim SizeNandBlock As Integer = mDev.SizeNandBlock(ce)
        Dim SizeNandBlockSum As Integer = mDev.SizeNandBlockSum(ce)
        Dim PagePerBlock As Integer = SizeNandBlock \ SizeNandPage
        Dim tmpBuf64(SizeNandBlock - 1) As Byte
        Dim tmpBuf(SizeNandPage - 1) As Byte
        Dim doneBlocks As Integer
        Dim AdrsBuffer(mDev.Md - 1) As Long, AdrsFlash(mDev.Md - 1) As Long
        Dim AdrsBuffer32(mDev.Md - 1) As Long
        Dim i As Integer
        Dim Id As Integer
        Dim GK As Integer
        Dim CeAddr As Integer
        Dim RealBlock As Integer
        Dim VerifyMd As Integer
        Dim StarAdrs As Long
        Dim SwByte As Integer, SwBit As Integer
        SwByte = mAppIni.SwByte
        SwBit = mAppIni.SwBit
        If mAppIni.StopBySwapBits = True Then
            SwBit = 0
        End If

        Dim strVR As String = ""
        If verifyByBlock = True Then
            strVR += ", 内含逐块校验"
        End If
        Dim strCD As String = String.Concat("正在编程器件", CalcAdNo(Report2.Md, False), strVR, ",", SwBit.ToString, "/", SwByte.ToString, " ...")
        ReportStart(Lang("正在编程", "Programing"), strCD)

        Dim oldProg As Integer  '旧百分比
        doneBlocks = 0
        Dim prog As Integer
        Dim partStart As Integer, partEnd As Integer
        Const TimeAddDef As Integer = 3000
        Dim TimeAdd As Integer = mOpt.PulseNand * mDev.SizeNandBlock(0) \ 20000 + TimeAddDef
        Dim RES As UP2013Module.ModuleDLL.gRes = NandDriver.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, TimeAdd)
        RES = NandDriver.SetMd(Report2.Md)
        If UCase(mDev.types) = "NAND" Then
            RES = NandDriver.SelectCeNand(0)
        End If

        Dim BadBlockBuffer As Integer = 0
        Const sFile As String = "Buffer0.buf"
        Dim fsBuf As New IO.FileStream(mOpt.BufferPath & "\" & sFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Try
            Dim strBadBlockMsg As String = ""
            Dim arrBadBlock(mDev.Md - 1) As System.Collections.ArrayList
            Dim arrNewBadBlock(mDev.Md - 1) As System.Collections.ArrayList
            Dim AL_NoneData As New System.Collections.ArrayList
            For i = 0 To mDev.Md - 1
                arrBadBlock(i) = New System.Collections.ArrayList
                arrNewBadBlock(i) = New System.Collections.ArrayList
            Next
            For ps As Integer = 0 To mPart.Length \ 6 - 1
                partStart = mPart(0 + 6 * ps)
                partEnd = mPart(1 + 6 * ps)
                Dim processBlocks As Integer = mPart(2 + 6 * ps)
                Dim availBlocks As Integer = mPart(3 + 6 * ps)
                Dim BBlockSum As Integer = mPart(4 + 6 * ps)
                RealBlock = mPart(5 + 6 * ps)
                If mAppIni.BadBlockMaxByPart = True Then
                    BBlockSum = mAppIni.BadBlockMaxCoundByPart(ps)
                End If

                If processBlocks = 0 Then
                    ReportAlarm("Skip blank partition #" & AddPre00((ps + 1).ToString) & ", block " & partStart.ToString & " - " & partEnd.ToString & ", none data block.", False)
                    Continue For
                End If

                doneBlocks = 0
                For i = 0 To mDev.Md - 1
                    AdrsBuffer32(i) = 0
                    AdrsBuffer(i) = partStart
                    AdrsFlash(i) = CLng(partStart) * SizeNandBlock
                Next
                Dim goNext As Boolean = True
                Do
                    prog = 100 * RealBlock / SizeNandBlockSum
                    If oldProg <> prog Then
                        oldProg = prog
                        Report2.Prog = prog
                        Report()
                    End If
                    If goNext = True Then
                        Id = Report2.Md
                    End If
                    Select Case mAppIni.SkipBadBlockMode
                        Case gBadBlockMode.Hardcopy ' 忽略坏块
                            For i = 0 To mDev.Md - 1 '* For
                                GK = Pow(2, i)
                                If (Id And GK) = 0 Then
                                    Continue For
                                End If
                                CeAddr = CInt(AdrsBuffer(i))
                                AdrsFlash(i) = CLng(CeAddr) * SizeNandBlock
                                If BadBlockTable(i * SizeNandBlockSum + CeAddr) > 0 Then
                                    Id = Id And (255 - GK)
                                    AdrsBuffer32(i) += 1
                                    '已有坏块
                                    arrBadBlock(i).Add(Hex(CeAddr))
                                    If Report2.MassMode = True Then
                                        SaveLogSite(Report2.AppId, "适配器#" & (i + 1).ToString & ": 忽略坏块, 在块 " & CeAddr & "(" & Hex(CeAddr) & "h).")
                                    Else
                                        SaveLogNormal("适配器#" & (i + 1).ToString & ": 忽略坏块, 在块 " & CeAddr & "(" & Hex(CeAddr) & "h).")
                                    End If


                                    If arrBadBlock(i).Count = 3 Then
                                        ReportAlarm("适配器#" & (i + 1).ToString & ": 忽略坏块, 在块 " & arrBadBlock(i)(0).ToString & "h," & arrBadBlock(i)(1).ToString & "h," & arrBadBlock(i)(2).ToString & "h...", False)
                                    End If
                                End If
                                If (AdrsBuffer32(i) > BBlockSum) Then
                                    Id = Id And (255 - GK)
                                    Report2.Md = Report2.Md And (255 - GK)
                                    ReportError(i, "编程错误", "适配器#" & (i + 1).ToString & ": 编程错误(EWP43), 在块 " & CeAddr.ToString & "(" & Hex(CeAddr) & "h), 坏块超限(" & AdrsBuffer32(i) & "/" & arrBadBlock(i).Count & ">" & BBlockSum.ToString & ")!")
                                    If Report2.Md = 0 Then
                                        ReportError("编程失败", "编程器件失败(EWP14)")
                                        fsBuf.Close()
                                        Return False
                                    End If
                                End If
                            Next
                        Case Else
                            For i = 0 To mDev.Md - 1 '* For
                                GK = Pow(2, i)
                                If (Id And GK) = 0 Then
                                    Continue For
                                End If
                                Dim CeAddr0 As Integer = AdrsBuffer(i)
                                For CeAddr = CeAddr0 To partEnd
                                    If BadBlockTable(i * SizeNandBlockSum + CeAddr) = 0 Then
                                        AdrsBuffer(i) = CeAddr
                                        AdrsFlash(i) = CLng(CeAddr) * SizeNandBlock
                                        Exit For
                                    End If
                                    AdrsBuffer32(i) += 1
                                    '已有坏块
                                    arrBadBlock(i).Add(Hex(CeAddr))

                                    If Report2.MassMode = True Then
                                        SaveLogSite(Report2.AppId, "适配器#" & (i + 1).ToString & ": 跳过坏块, 在块 " & CeAddr & "(" & Hex(CeAddr) & "h/0x" & Hex(CeAddr * mDev.SizeNandBlock(ce)) & ").")
                                    Else
                                        SaveLogNormal("适配器#" & (i + 1).ToString & ": 跳过坏块, 在块 " & CeAddr & "(" & Hex(CeAddr) & "h/0x" & Hex(CeAddr * mDev.SizeNandBlock(ce)) & ").")
                                    End If
                                    If arrBadBlock(i).Count = 3 Then
                                        ReportAlarm("适配器#" & (i + 1).ToString & ": 跳过坏块, 在块 " & arrBadBlock(i)(0).ToString & "h," & arrBadBlock(i)(1).ToString & "h," & arrBadBlock(i)(2).ToString & "h...", False)
                                    End If
                                    If (AdrsBuffer32(i) > BBlockSum) Then
                                        Id = Id And (255 - GK)
                                        Report2.Md = Report2.Md And (255 - GK)
                                        ReportError(i, "编程错误", "适配器#" & (i + 1).ToString & ": 编程错误(EWP03), 在块 " & CeAddr.ToString & "(" & Hex(CeAddr) & "h), 所在分区" & (ps + 1).ToString & " 坏块超限(" & AdrsBuffer32(i) & "/" & arrBadBlock(i).Count & ">" & BBlockSum.ToString & ")!")
                                        If Report2.Md = 0 Then
                                            ReportError("编程失败", "编程器件失败(EWP04)")
                                            fsBuf.Close()
                                            Return False
                                        End If
                                        GoTo GoWrite
                                    End If
                                    If CeAddr = partEnd Then
                                        '最后块是坏块
                                        If mAppIni.SkipBadBlockMode = gBadBlockMode.Partition Then
                                            Id = Id And (255 - GK)
                                            Report2.Md = Report2.Md And (255 - GK)
                                            ReportError(i, "编程错误", "适配器#" & (i + 1).ToString & ": 编程错误(EWP05), 在块 " & CeAddr.ToString & "(" & Hex(CeAddr) & "h), 芯片所在分区" & (ps + 1).ToString & " 末块(" & Hex(CeAddr) & "h)为坏块, 已没空闲块写入数据块(" & Hex(RealBlock) & "h)!")
                                            If Report2.Md = 0 Then
                                                ReportError("编程失败", "编程器件失败(EWP06)")
                                                fsBuf.Close()
                                                Return False
                                            End If
                                            GoTo GoWrite
                                        ElseIf mAppIni.SkipBadBlockMode = gBadBlockMode.Skip Then
                                            If processBlocks + AdrsBuffer32(i) > mDBT_Count Then
                                                Id = Id And (255 - GK)
                                                Report2.Md = Report2.Md And (255 - GK)
                                                ReportError(i, "", "适配器#" & (i + 1).ToString & ": 编程错误(EWP23), 在块 " & CeAddr.ToString & "(" & Hex(CeAddr) & "h), 末块(" & Hex(CeAddr) & "h)为坏块，并且坏块数目共 " & arrBadBlock(i).Count.ToString & "块, 已没空闲块写入有效数据块(共 " & mDBT_Count.ToString & "块)!")
                                                If Report2.Md = 0 Then
                                                    ReportError("编程失败", "编程器件失败(EWP024)")
                                                    fsBuf.Close()
                                                    Return False
                                                End If
                                                GoTo GoWrite
                                            End If
                                        End If
                                    End If
                                    If mAppIni.StopByGoodBlocks And (CeAddr >= mAppIni.GoodBlockStart(0) And CeAddr <= mAppIni.GoodBlockEnd(0)) Then
                                        Id = Id And (255 - GK)
                                        Report2.Md = Report2.Md And (255 - GK)
                                        ReportError(i, "", "适配器#" & (i + 1).ToString & ": 编程错误(EWP14), 在块 " & CeAddr.ToString & "(" & Hex(CeAddr) & "h), 位于 [必须保证好块的区域]!")
                                        If Report2.Md = 0 Then
                                            ReportError("编程失败", "编程器件失败(EWP014)")
                                            fsBuf.Close()
                                            Return False
                                        End If
                                        GoTo GoWrite
                                    End If
                                Next
                                If CeAddr > partEnd Then
                                    Id = Id And (255 - GK)
                                    If Id = 0 And goNext = True Then
                                        'All bad blocks.
                                        Exit Do
                                    End If
                                End If
GoWrite:
                            Next
                    End Select
                    If mAppIni.WriteBlankBlock = False AndAlso mParData00FF01(ce, RealBlock) = 255 Then
                        '空白块不写
                        AL_NoneData.Add(Hex(RealBlock))
                        doneBlocks += 1
                        If doneBlocks = processBlocks Then
                            Exit Do
                        End If
                        RealBlock += 1
                        If RealBlock = SizeNandBlockSum Then
                            '最后一块是空白的，跳出
                            ReportAlarm("Ignore blank block in last block " & RealBlock.ToString & "(" & Hex(RealBlock) & "h).", False)
                            Exit Do
                        End If

                        For i = 0 To mDev.Md - 1 '* For
                            '找一下空闲的好块
                            If (Report2.Md And (2 ^ i)) = 0 Then
                                Continue For
                            End If
                            AdrsBuffer(i) += 1
                            If AdrsBuffer(i) < SizeNandBlockSum Then
                                Continue For
                            End If
                            '超过芯片最大坏块限制！
                            If mAppIni.SkipBadBlockMode = gBadBlockMode.Partition Then
                                ReportError("编程失败", "编程器件失败(EWP013)")
                                fsBuf.Close()
                                Return False
                            End If
                            Id = Id And (255 - 2 ^ i)
                            If Id = 0 Then
                                Exit Do
                            End If
                        Next
                        Continue Do
                    End If
                    goNext = True
                    If Id > 0 Then
                        '*******************************写文件, 适配器***********************************
                        RES = NandDriver.WriteNand(fsBuf, CLng(RealBlock) * SizeNandBlock, AdrsFlash, SizeNandBlock, SizeNandPage, Id, Report2.Rmd)
                        If isCancel(RES, "ECM022") Then
                            fsBuf.Close()
                            Return False
                        End If
                        If RES = UP2013Module.ModuleDLL.gRes.Warning Then
                            RES = UP2013Module.ModuleDLL.gRes.Pass
                        End If
                        If RES = UP2013Module.ModuleDLL.gRes.Pass Then
                        Else
                            ReportError("编程失败", "编程器件失败(EWP05), 在缓冲区块 " & Hex(RealBlock) & "h, 地址 " & Hex(RealBlock * mDev.SizeNandBlock(0) \ (mDev.BwNand(0) \ 8)) & "h(x" & mDev.BwNand(0) & ").   (" & Now.ToString & ")")
                            fsBuf.Close()
                            Return False
                        End If

                        BadBlockBuffer = 0
                        For i = 0 To mDev.Md - 1
                            '打印新坏块在块内信息
                            GK = Pow(2, i)
                            If (Id And GK) = 0 Then
                                Continue For
                            End If
                            If (Report2.Rmd And GK) > 0 Then
                                Continue For
                            End If
                            If verifyByBlock = True Then
                                ReportAlarm("适配器#" & (i + 1).ToString & ": Will be mark new bad block " & AdrsBuffer(i).ToString & "(" & Hex(AdrsBuffer(i)) & "h)", False)
                                BadBlockBuffer = BadBlockBuffer Or GK
                            End If
                        Next
                        If verifyByBlock = False Then
                            doneBlocks += 1
                            If doneBlocks = processBlocks Then
                                Exit Do
                            End If
                            RealBlock += 1
                            For i = 0 To mDev.Md - 1 '* For
                                If (Report2.Md And (2 ^ i)) = 0 Then
                                    Continue For
                                End If
                                AdrsBuffer(i) += 1
                                If AdrsBuffer(i) < SizeNandBlockSum Then
                                    Continue For
                                End If
                                '超过芯片最大坏块限制！
                                If mAppIni.SkipBadBlockMode = gBadBlockMode.Partition Then
                                    ReportError("编程失败", "编程器件失败(EWP08)")
                                    fsBuf.Close()
                                    Return False
                                End If
                                Id = Id And (255 - 2 ^ i)
                                If Id = 0 Then
                                    Exit Do
                                End If
                            Next
                            Continue Do
                        Else
                            '*******************************校验文件, 逐块***********************************
                            StarAdrs = CLng(RealBlock) * SizeNandBlock
                            RES = NandDriver.VerifyNand(fsBuf, StarAdrs, AdrsFlash, SizeNandBlock, SizeNandPage, Id, VerifyMd, SwBit, SwByte)
                            If isCancel(RES, "ECM023") Then
                                fsBuf.Close()
                                Return False
                            End If
                            If RES <> UP2013Module.ModuleDLL.gRes.Pass Then
                                ReportError("编程失败", "编程时逐块校验失败(EWP09), 在缓冲区块 " & RealBlock.ToString & "(" & Hex(RealBlock) & "h), 地址 " & Hex(RealBlock * mDev.SizeNandBlock(0) \ (mDev.BwNand(0) \ 8)) & "h(x" & mDev.BwNand(0) & ").   (" & Now.ToString & ")")
                                fsBuf.Close()
                                Return False
                            End If
                            If VerifyMd <> (Id Xor BadBlockBuffer) Or BadBlockBuffer > 0 Then
                                '********************适配器*****************************
                                Dim FailCount As Integer = 0
                                If WriteNandBadBlockMark(ce, AdrsBuffer, Id, VerifyMd, FailCount, arrNewBadBlock) = False Then
                                    Report2.Md = 0
                                    fsBuf.Close()
                                    Return False
                                End If
                                If FailCount > 0 Then
                                    Id = FailCount
                                    goNext = False
                                    Continue Do
                                End If
                            End If
                        End If
                    End If
                    '***********************************************************************************
                    If goNext = True Then
                        doneBlocks += 1
                        If doneBlocks = processBlocks Then
                            Exit Do
                        End If
                        RealBlock += 1
                        For i = 0 To mDev.Md - 1 '* For
                            If (Report2.Md And (2 ^ i)) = 0 Then
                                Continue For
                            End If
                            AdrsBuffer(i) += 1
                            If AdrsBuffer(i) < SizeNandBlockSum Then
                                Continue For
                            End If
                            '超过芯片最大坏块限制！
                            If mAppIni.SkipBadBlockMode = gBadBlockMode.Partition Then
                                ReportError("编程失败", "编程器件失败(EWP10)")
                                fsBuf.Close()
                                Return False
                            End If
                            Id = Id And (255 - 2 ^ i)
                            If Id = 0 Then
                                Exit Do
                            End If
                        Next
                    End If
                Loop
            Next
            fsBuf.Close()

            Dim blockTexts(0) As String
            For I = 0 To mDev.Md - 1
                If (Report2.Md And (2 ^ I)) = 0 Then
                    Continue For
                End If
                If arrBadBlock(I) Is Nothing Then
                    Continue For
                End If
                If arrBadBlock(I).Count > 0 Then
                    ReDim blockTexts(arrBadBlock(I).Count - 1)
                    For j = 0 To arrBadBlock(I).Count - 1
                        blockTexts(j) = arrBadBlock(I).Item(j).ToString & "h"
                    Next
                    If arrBadBlock(I).Count > 10 Then
                        strBadBlockMsg = String.Join(",", blockTexts, 0, 8) & "..." & arrBadBlock(I).Item(arrBadBlock(I).Count - 1).ToString & "h."
                    Else
                        strBadBlockMsg = String.Join(",", blockTexts) & "."
                    End If
                Else
                    Continue For
                End If
                If mAppIni.SkipBadBlockMode = gBadBlockMode.Hardcopy Then
                    ReportAlarm("适配器#" & (I + 1).ToString & ": 忽略芯片坏块数目共 " & arrBadBlock(I).Count.ToString & "块: " & strBadBlockMsg, False)
                Else
                    ReportAlarm("适配器#" & (I + 1).ToString & ": 跳过芯片坏块数目共 " & arrBadBlock(I).Count.ToString & "块: " & strBadBlockMsg, False)
                End If
            Next

            For I = 0 To mDev.Md - 1
                If (Report2.Md And (2 ^ I)) = 0 Then
                    Continue For
                End If

                If arrNewBadBlock(I) Is Nothing Then
                    Continue For
                End If
                If arrNewBadBlock(I).Count > 0 Then
                    ReDim blockTexts(arrNewBadBlock(I).Count - 1)
                    For j = 0 To arrNewBadBlock(I).Count - 1
                        blockTexts(j) = arrNewBadBlock(I).Item(j).ToString & "h"
                    Next
                    If arrNewBadBlock(I).Count > 10 Then
                        strBadBlockMsg = String.Join(",", blockTexts, 0, 8) & "..." & arrNewBadBlock(I).Item(arrNewBadBlock(I).Count - 1).ToString & "h."
                    Else
                        strBadBlockMsg = String.Join(",", blockTexts) & "."
                    End If
                Else
                    Continue For
                End If
                ReportAlarm("适配器#" & (I + 1).ToString & ": 标志芯片新坏块数目共 " & arrNewBadBlock(I).Count.ToString & "块: " & strBadBlockMsg, False)
            Next

            If Not AL_NoneData Is Nothing AndAlso AL_NoneData.Count > 0 Then
                ReDim blockTexts(AL_NoneData.Count - 1)
                For j = 0 To AL_NoneData.Count - 1
                    blockTexts(j) = AL_NoneData.Item(j).ToString & "h"
                Next
                If AL_NoneData.Count > 10 Then
                    strBadBlockMsg = String.Join(",", blockTexts, 0, 8) & "..." & AL_NoneData.Item(AL_NoneData.Count - 1).ToString & "h."
                Else
                    strBadBlockMsg = String.Join(",", blockTexts) & "."
                End If

                ReportAlarm("忽略空白块数目共 " & AL_NoneData.Count.ToString & "块: " & strBadBlockMsg, False)
            End If

            ReportSuccess(Lang("编程成功", "Program success"), Lang("编程器件成功", "Program device success."))
            Return True
        Catch ex As Exception
            If Not fsBuf Is Nothing Then
                fsBuf.Close()
            End If
            Report2.Md = 0 'The End of this file writing.
            ReportAlarm(ex.ToString, False)
            ReportError(Lang("编程错误", "Program Error"), String.Concat(Lang("编程器件错误", "Program device error"), "(EWP0FF)!"))
            Return False
        End Try
    End Function

    Private Function InitNandBadBlockData(ByVal ce As Integer, ByVal days As String, ByRef buf00() As Byte) As Boolean
        Dim BwNand As Integer = mDev.BwNand(ce)
        Dim SizeNandPage As Integer = mDev.SizeNandPage(ce)
        Dim SizeNandBlock As Integer = mDev.SizeNandBlock(ce)
        Dim SizeNandBlockSum As Integer = mDev.SizeNandBlockSum(ce)
        Dim SizeNandMain As Integer = mDev.SizeNandMain(ce)
        Dim SizeNandSpare As Integer = mDev.SizeNandSpare(ce)
        Dim PagePerBlock As Integer = SizeNandBlock \ SizeNandPage
        If SizeNandSpare = 0 Then
            SizeNandSpare = 64
            SizeNandPage += SizeNandSpare
            SizeNandBlock = SizeNandPage * PagePerBlock
        End If
        ReDim buf00(SizeNandBlock - 1)
        Dim tmp1() As Byte = System.Text.Encoding.Default.GetBytes(days)
        buf00(0 + SizeNandPage) = Asc("U")
        buf00(1 + SizeNandPage) = Asc("P")
        buf00(2 + SizeNandPage) = Asc("B")
        buf00(3 + SizeNandPage) = Asc("B")
        buf00(4 + SizeNandPage) = Asc("V")
        buf00(5 + SizeNandPage) = Asc("3")
        buf00(6 + SizeNandPage) = Asc("M")
        buf00(7 + SizeNandPage) = Asc("K")
        System.Array.Copy(tmp1, 0, buf00, 8 + SizeNandPage, tmp1.Length)
        System.Array.Copy(buf00, SizeNandPage, buf00, SizeNandBlock - SizeNandPage, tmp1.Length + 8)
        Return True


    End Function

End Class
