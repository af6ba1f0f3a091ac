' Runs one programming pass on a multi-socket programmer and parses the per-area partition table
' files that describe the data to write. Report2.Md is the shared bitmask of sockets still active,
' with bit n for socket #n+1. Each stage clears the bits of failing sockets, sets Report2 fields
' and calls Report(). CalcPar fills the partition arrays from the buffer files. StartProgram
' checks adapter contact, downloads the library and calls PowerOn, which uses DisplayOver to drop
' sockets with supply faults; StopProgram then turns the surviving mask into per-socket results,
' LEDs, CID logging and status text, and powers off.
Imports System.Math
Imports System.Threading
Imports System.IO
Imports UP2013Module.ModuleDLL
Partial Friend Class ClassFlash
#Region "类变量"


#End Region


#Region "量产"

    ''' <summary>
    ''' Reads Buffer&lt;k&gt;.par for each selected area: a header line, then one line per partition
    ''' with five hex fields (file address, card address, chip address, size, checksum). It returns
    ''' False on an empty file, a zero total data size, a malformed header, a header checksum
    ''' mismatch or any parse exception.
    ''' </summary>
    Friend Function CalcPar(ByRef mPar As UP2013Module.ModuleDLL.gPartStructure, ByVal SelectArea() As Boolean) As Boolean
        Dim parFile As String
        Dim tmpSize As Long
        Dim maxPartCount As Integer

        Try

            ' Every per-area array has five rows (areas 0 to 4) and starts with one column, so
            ' values from a previous call are discarded.
            ReDim mPar.ParAddrFile(4, 0)
            ReDim mPar.ParAddrCard(4, 0)
            ReDim mPar.ParAddrChip(4, 0)
            ReDim mPar.ParSize(4, 0)
            ReDim mPar.ParCheckSum(4, 0)
            ReDim mPar.DataSize(4)
            ReDim mPar.AreaCheckSum(4)


            ReDim mParCountArea(4)
            ' The second dimension is sized from the block count of area 0, and it bounds the
            ' partition index for every area.
            ReDim mParData00FF01(4, mDev.SizeNandBlockSum(0) - 1)

            ' SelectArea must have an entry for each index of mDev.SizeNand. Areas that are
            ' unselected or have no file keep their zeroed entries.
            For k = 0 To UBound(mDev.SizeNand)
                If Not SelectArea(k) Then Continue For
                parFile = mOpt.BufferPath & "\Buffer" & k.ToString & ".par"
                If Not File.Exists(parFile) Then Continue For


                Dim parLines() As String = File.ReadAllLines(parFile)
                If parLines.Length = 0 Then
                    ReportError("分区表错误", "分区表格式错误" & k & "!")
                    Return False
                End If

                Dim parFields() As String = Split(parLines(0), ",")
                ' The header line is not counted. For example, a header plus three partition lines
                ' gives partCount 3, and the columns grow to upper bound 3.
                Dim partCount As Integer = parLines.Length - 1
                ' ReDim Preserve may only change the last dimension, which is the one grown here.
                ' The arrays only ever grow, so entries parsed for earlier areas survive.
                If partCount > maxPartCount Then
                    ReDim Preserve mPar.ParAddrFile(4, partCount)
                    ReDim Preserve mPar.ParAddrCard(4, partCount)
                    ReDim Preserve mPar.ParAddrChip(4, partCount)
                    ReDim Preserve mPar.ParSize(4, partCount)
                    ReDim Preserve mPar.ParCheckSum(4, partCount)
                    maxPartCount = partCount
                End If


                ' A header-only file yields one all-zero partition and a partition count of 1, and
                ' it skips the header checksum check.
                If partCount = 0 Then
                    mPar.ParAddrFile(k, 0) = 0
                    mPar.ParAddrCard(k, 0) = 0
                    mPar.ParAddrChip(k, 0) = 0
                    mPar.ParSize(k, 0) = 0
                    mPar.DataSize(k) = 0
                    mPar.ParCheckSum(k, 0) = 0
                    mParData00FF01(k, 0) = 0
                    mParCountArea(k) = 1
                Else
                    mPar.DataSize(k) = 0
                    For i = 0 To partCount - 1
                        parFields = Split(parLines(i + 1), ",")
                        ' Lines without exactly five fields are skipped and leave zeros. A field
                        ' that is not valid hex makes CLng throw, and the Catch below handles it.
                        If parFields.Length = 5 Then
                            mPar.ParAddrFile(k, i) = CLng("&h" & parFields(0))
                            mPar.ParAddrCard(k, i) = CLng("&h" & parFields(1))
                            mPar.ParAddrChip(k, i) = CLng("&h" & parFields(2))
                            mPar.ParSize(k, i) = CLng("&h" & parFields(3))
                            mPar.DataSize(k) += mPar.ParSize(k, i)
                            mPar.ParCheckSum(k, i) = CLng("&h" & parFields(4))
                            '00,ff,01
                            If mPar.ParCheckSum(k, i) = 0 Then
                                mParData00FF01(k, i) = 0
                            ElseIf mPar.ParCheckSum(k, i) = mPar.ParSize(k, i) * &HFF Then
                                mParData00FF01(k, i) = &HFF
                            Else
                                mParData00FF01(k, i) = 1
                            End If
                        End If
                    Next i
                    If mPar.DataSize(k) = 0 Then
                        ReportError("分区表错误", "解析分区表" & k.ToString & "错误[ECP3]! max=" & partCount.ToString)
                        Return False
                    End If


                    ' Header field 4 must equal the sum of the partition checksums, for example
                    ' &H30 for partitions with &H10 and &H20. Header field 2, when it is
                    ' non-empty, sets the single ParType, so the last such area processed sets it.
                    parFields = Split(parLines(0), ",")
                    If parFields.Length = 5 Then
                        Dim fsum As Long = CLng("&H" & parFields(4))
                        tmpSize = 0
                        For i = 0 To partCount - 1
                            tmpSize += mPar.ParCheckSum(k, i)
                        Next
                        If tmpSize <> fsum Then
                            ReportError("分区表错误", "解析分区表" & k & "错误[ECP01]! " & "Area=" & k.ToString)
                            Return False
                        End If
                        mPar.AreaCheckSum(k) = fsum
                        If parFields(2) <> "" Then mPar.ParType = parFields(2)
                    Else
                        ReportError("分区表错误", "解析分区表" & k & "错误[ECP02]!")
                        Return False
                    End If

                End If


            Next k


            Return True

        Catch ex As Exception
            ' Setting mCancel makes a later StopProgram take its user-cancel branch.
            mCancel = True
            Report2.Md = 0
            ReportError("", "分区表错误(ex): " & ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Builds the 1-based numbers of sockets whose bits are set in both smd and Report2.MdStart,
    ''' checking bits 0 to 7. For example, MdStart=&amp;HFF and smd=5 give " (#1, #3)", or " #1, #3"
    ''' with NoneKuohao. When no bit matches, the string stays " (" and the result is " #NULL".
    ''' </summary>
    Friend Function CalcAdNo(ByVal smd As Integer, Optional ByVal NoneKuohao As Boolean = False) As String
        Dim mStr As String = " ("
        Dim i As Integer = 0
        Dim bit As Integer
        Dim ii As Integer
        Do
            bit = Pow(2, i)
            If Report2.MdStart And bit Then
                If smd And bit Then
                    mStr = mStr & "#" & (i + 1).ToString & ", "
                    ii += 1
                End If
            End If
            i += 1
        Loop While i <= 7
        If mStr.Length > 2 Then
            If NoneKuohao Then
                ' This drops the leading " (" and the trailing ", ". Going by the length, " (#1,
                ' #3, " becomes "#1, #3".
                mStr = " " & Mid(mStr, 3, mStr.Length - 4)
            Else
                mStr = Mid(mStr, 1, mStr.Length - 2) & ")"
            End If
        Else
            mStr = " #NULL"
        End If
        Return mStr
    End Function

    ''' <summary>
    ''' Order matters here. The adapter check sets Report2.Md, the contact check narrows it, then
    ''' the library download runs, and PowerOn runs only while a socket remains. Any failure returns
    ''' False with an error already reported.
    ''' </summary>
    Friend Function StartProgram(Optional ByVal libNo As Integer = 0, Optional ByVal checkTouchMaster As Boolean = False) As Boolean
        Report2.TotalTimes = My.Computer.Clock.TickCount
        Report2.Oper = "StartProgram"
        ResAllByMd(gRes.Programming)
        Report()
        mOk = False
        mCancel = False
        Report2.CommError = False
        NandDriver.Cancel = False

        InitReport()
        NandDriver.LedOff(1)

#Region "检查适配器(烧录)"
        Report2.Oper = "CheckAd"
        ' CheckForTouchSub resets Report2.Md to the current mask and clears it on failure.
        If Not CheckForTouchSub(Report2.Md) Then ' BlankCheck
            ResAll(gRes.ErrorByJiChuang)
            Report()
            Return False
        End If

        Dim resdl As gRes
        ' The contact check runs when it is enabled in the options or in mass mode. Otherwise
        ' every active socket counts as touched.
        If mOpt.CheckTouch Or Report2.MassMode Then
            If Not CheckTouch(Report2.TouchOk, checkTouchMaster) Then
                Report2.Md = 0
                Return False
            End If
            If (Report2.Md And Report2.TouchOk) <> Report2.Md Then
                ' 511 - TouchOk is the complement over nine bits (sockets #1 to #9). For example,
                ' Md=&H0F and TouchOk=&H0B report &H04 (socket #3), and Md then becomes &H0B.
                Dim noTouchAd As String = CalcAdNo(Report2.Md And (511 - Report2.TouchOk))
                Report2.Info = Lang("适配器接触不良", "Adapter NoTouch ") & noTouchAd & "   (" & Now.ToString & ")"
                Report2.Log = "        " & Lang("编程器主机", "Programmer Site") & (Report2.AppId + 1).ToString & " " & Report2.Info
                Report2.Info = "        " & Report2.Info
                Report2.Color = gColor.ErrorByTouch
                Report()
                Report2.Md = Report2.Md And Report2.TouchOk
                If Report2.Md = 0 Then Return False
            End If
        Else
            Report2.TouchOk = Report2.Md
        End If
#End Region

        ' The timer restarts here, so the elapsed time StopProgram shows leaves out the contact
        ' checks.
        Report2.TotalTimes = My.Computer.Clock.TickCount
        Report2.Oper = "StartProgram"
        resdl = NandDriver.dlOne(libNo)
        If isCancel(resdl, "ECM001") Then Return False
        If Report2.Md Then If Not PowerOn(False) Then Return False

        Report2.Oper = "Programming"
        ResAllByMd(gRes.Programming)
        Report()

        Return True
    End Function

    ''' <summary>
    ''' Powers the sockets in Report2.Md one by one, and DisplayOver removes the sockets flagged as
    ''' faulty. A hardware reset follows, and a reset result other than Pass fails the call.
    ''' </summary>
    Friend Function PowerOn(ByVal vpp As Boolean) As Boolean
        Const f As String = "PowerOn : "
        Dim over(4) As Byte
        Dim mdover As Integer
        Dim md As Integer = Report2.Md
        Dim resdl As gRes = NandDriver.PowerOnOneByOne(md, vpp, mdover, over)
        If isCancel(resdl, f & "ECM002") Then Return False
        DisplayOver(mdover, over)
        resdl = NandDriver.ResetHard()
        If isCancel(resdl, f & "ECM003") Then Return False
        If resdl <> gRes.Pass Then
            Report2.Info = Lang("复位硬件错误", "Reset hardware error.")
            Report2.Log = Report2.Info
            Report2.Color = gColor.ErrorByParSoft
            Report()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' mdover holds one over-current bit per socket. Bytes over(1) to over(3) are VCC, VCCQ and
    ''' VPP: the high nibble flags "too high" and the low nibble flags "too low", one bit per index
    ''' below mDev.Md\2. Any flagged index is removed from Report2.Md. The function returns False
    ''' once no socket is left.
    ''' </summary>
    Friend Function DisplayOver(ByVal mdover As Integer, ByVal over() As Byte) As Boolean
        Report2.Info = ""
        Dim ii As Integer
        Dim bit As Integer
        For ii = 0 To mDev.Md - 1
            bit = Pow(2, ii)
            If Report2.Md And bit Then
                If mdover And bit Then
                    ReportError(ii, "供电过流", Lang("供电过流(EMA001)!", "Current overload(EMA001)!"))
                    Report2.Md = Report2.Md And (255 - bit)
                End If
            End If
        Next ii

        For ii = 0 To mDev.Md \ 2 - 1
            bit = Pow(2, ii)
            If Report2.Md And bit Then
                ' For example, over(1)=&H21 flags index 1 as VCC too high (&H21>>4 = 2) and index
                ' 0 as VCC too low (bit 1).
                If (over(1) >> 4) And bit Then
                    Report2.Md = Report2.Md And (255 - bit)
                    ReportError(ii, "", Lang("VCC电压太高", "VCC too hight"))
                End If
                If over(1) And bit Then
                    Report2.Md = Report2.Md And (255 - bit)
                    ReportError(ii, "", Lang("VCC电压太低", "VCC too low"))
                End If

                If (over(2) >> 4) And bit Then
                    Report2.Md = Report2.Md And (255 - bit)
                    ReportError(ii, "", Lang("VCCQ电压太高", "VCCQ too hight"))
                End If
                If over(2) And bit Then
                    Report2.Md = Report2.Md And (255 - bit)
                    ReportError(ii, "", Lang("VCCQ电压太低", "VCCQ too low"))
                End If

                If (over(3) >> 4) And bit Then
                    Report2.Md = Report2.Md And (255 - bit)
                    ReportError(ii, "", Lang("VPP电压太高", "VPP too hight"))
                End If
                If over(3) And bit Then
                    Report2.Md = Report2.Md And (255 - bit)
                    ReportError(ii, "", Lang("VPP电压太低", "VPP too low"))
                End If
            End If
        Next ii



        ' The over(4) flags concern socket #9 and the shared VCCE, VCCQE and VCCIO rails. They are
        ' only reported and do not change Report2.Md.
        If over(4) And &H1 Then
            ReportError("", Lang("适配器#9（母片座）供电过流", "Socket #9 MASTER is current overload."))
        End If
        If over(4) And &H4 Then
            ReportError("", Lang("VCCE电压太低", "VCCE voltage is too low."))
        End If
        If over(4) And &H8 Then
            ReportError("", Lang("VCCE电压太高", "VCCE voltage is too high."))
        End If
        If over(4) And &H10 Then
            ReportError("", Lang("VCCQE电压太低", "VCCQE voltage is too low."))
        End If
        If over(4) And &H20 Then
            ReportError("", Lang("VCCQE电压太高", "VCCQE voltage is too high."))
        End If
        If over(4) And &H40 Then
            ReportError("", Lang("VCCIP电压太低", "VCCIO voltage is too low."))
        End If
        If over(4) And &H80 Then
            ReportError("", Lang("VCCIO电压太高", "VCCIO voltage is too high."))
        End If
        If Report2.Md = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Handles over-current only. Bits 0 to mDev.Md-1 drop sockets, and bit 8 (&amp;H100) reports
    ''' socket #9 without changing the mask.
    ''' </summary>
    Friend Sub DisplayOver(ByVal mdover As Integer)
        Report2.Info = ""
        Dim ii As Integer
        Dim bit As Integer
        For ii = 0 To mDev.Md - 1
            bit = Pow(2, ii)
            If Report2.Md And bit Then
                If mdover And bit Then
                    Report2.Md = Report2.Md And (255 - bit)
                    ReportError(ii, "供电过流", Lang("供电过流(EMA002)!", "Current overload(EMA002)!"))
                End If
            End If
        Next ii
        If mdover And &H100 Then
            ReportError("", Lang("适配器#9（母片座）供电过流", "Socket #9 MASTER is current overload."))
        End If

    End Sub

    ''' <summary>
    ''' Lists each started socket with a status code. The checks run in this order: DS for a socket
    ''' disabled in MdNc, NT for no contact, reOK/reNG for a socket run by retry, else OK/NG from
    ''' Report2.Res. For example, MdStart=3 with Res(0)=Pass and Res(1)=Fail gives " (#1=OK,
    ''' #2=NG)".
    ''' </summary>
    Friend Function CalcAdStatus() As String
        Dim mStr As String = " ("
        Dim i As Integer
        Dim bit As Integer
        Dim istart As Integer
        Dim iend As Integer
        ' A start mask of exactly 256 means only socket #9 was started, so only bit 8 is listed.
        If Report2.MdStart = 256 Then
            istart = 8
            iend = 8
        Else
            istart = 0
            iend = mDev.Md - 1
        End If
        For i = istart To iend
            bit = Pow(2, i)
            If Report2.MdStart And bit Then
                mStr = mStr & "#" & (i + 1).ToString & "="
                If Report2.MdNc And bit Then
                    mStr = mStr & "DS"
                ElseIf (Report2.TouchOk And bit) = 0 Then
                    mStr = mStr & "NT"
                ElseIf Report2.RunByRetry And bit Then
                    If Report2.Res(i) = gRes.Pass Then
                        mStr = mStr & "reOK"
                    Else
                        mStr = mStr & "reNG"
                    End If
                Else
                    If Report2.Res(i) = gRes.Pass Then
                        mStr = mStr & "OK"
                    Else
                        mStr = mStr & "NG"
                    End If
                End If
                mStr = mStr & ", "
            End If
        Next i
        If mStr.Length > 2 Then
            mStr = Mid(mStr, 1, mStr.Length - 2) & ")"
        Else
            ' When nothing was listed, the result is " (*".
            mStr = mStr & "*"
        End If

        Return mStr
    End Function

    ''' <summary>
    ''' For each nonzero fault mask (CID, OTP, blank), enabled sockets are marked Fail if flagged
    ''' and Pass otherwise, then reported under their own operation name. The saved results are
    ''' restored at the end, so callers see Report2.Res unchanged.
    ''' </summary>
    Private Sub ErrorByCidOptBlank()
        Dim res(7) As gRes
        Dim i As Integer
        Dim bit As Integer
        For i = 0 To 7
            res(i) = Report2.Res(i)
        Next
        If mMdErrorByCid > 0 Then
            i = 0
            Do
                bit = Pow(2, i)
                If (Report2.MdNc And bit) <= 0 Then
                    If mMdErrorByCid And bit Then
                        Report2.Res(i) = gRes.Fail
                    Else
                        Report2.Res(i) = gRes.Pass
                    End If
                End If
                i += 1
            Loop While i <= 7
            Report2.Oper = "ErrorByCid"
            Report()
        End If


        If mMdErrorByOtp > 0 Then
            i = 0
            Do
                bit = Pow(2, i)
                If (Report2.MdNc And bit) <= 0 Then
                    If mMdErrorByOtp And bit Then
                        Report2.Res(i) = gRes.Fail
                    Else
                        Report2.Res(i) = gRes.Pass
                    End If
                End If
                i += 1
            Loop While i <= 7
            Report2.Oper = "ErrorByOtp"
            Report()
        End If


        If mMdErrorByBlank > 0 Then
            i = 0
            Do
                bit = Pow(2, i)
                If (Report2.MdNc And bit) <= 0 Then
                    If mMdErrorByBlank And bit Then
                        Report2.Res(i) = gRes.Fail
                    Else
                        Report2.Res(i) = gRes.Pass
                    End If
                End If
                i += 1
            Loop While i <= 7
            Report2.Oper = "ErrorByBlank"
            Report()
        End If

        i = 0
        Do
            Report2.Res(i) = res(i)
            i += 1
        Loop While i <= 7
    End Sub

    ''' <summary>
    ''' Counts consecutive runs in which each started, enabled socket dropped out of Report2.Md, and
    ''' any success resets the count. Reaching ngContMax (5 by default) adds the socket to MdNc and
    ''' removes it from Md. For example, five failures in a row disable it on the fifth call. The
    ''' function returns False when no socket remains active.
    ''' </summary>
    Private Function StopMassByNgCont(Optional ByVal ngContMax As Integer = 5) As Boolean
        Dim bit As Integer
        Dim ii As Integer
        For ii = 0 To mDev.Md - 1
            bit = Pow(2, ii)
            If Report2.MdStart And bit Then
                If (Report2.MdNc And bit) <= 0 Then
                    If Report2.Md And bit Then
                        mMdStopByNgCont(ii) = 0
                    Else
                        mMdStopByNgCont(ii) += 1
                        If mMdStopByNgCont(ii) >= ngContMax Then
                            Report2.MdNc = Report2.MdNc Or bit
                            Report2.Md = Report2.Md And (255 - bit)
                            ReportError(ii, Lang("禁用座头", "Error Mass"), Lang("连续NG抛料超过指定次数: " & ngContMax & " (ENG008)！自动禁用适配器Socket#" & (ii + 1), _
                                "Continuous NG more than the specified number of times """ & ngContMax & """ (ENG008)！Automatically disable adapter Socket#" & (ii + 1)))
                        End If
                    End If
                End If
            End If
        Next ii
        If Report2.Md = 0 Then
            ReportError("", Lang("已经禁用所有适配器，将停止量产烧录", "All adapters have been disabled and will stop mass program."))
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Joins the CIDs with "|" and removes the trailing bar. For example, {"A","B"} becomes "A|B",
    ''' and an empty array gives "".
    ''' </summary>
    Private Sub ReportMainSaveLogCid(ByVal cidVal() As String)
        Dim cidList As String = ""
        Dim i As Integer
        For i = 0 To cidVal.Length - 1
            cidList = cidList & cidVal(i) & "|"
        Next i
        If Right(cidList, 1) = "|" Then cidList = Left(cidList, cidList.Length - 1)
        Report2.Oper = "SaveLogCid"
        Report2.Info = cidList
        Report()
    End Sub

    Private Function CheckMassCidOk(ByVal cidVal As String) As Boolean
        If cidVal = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' ok=False clears the mask, so every started socket ends as Fail. The communication-error and
    ''' cancel paths also clear the mask, power off, reset RunByRetry and return False before any
    ''' results are computed.
    ''' </summary>
    Friend Function StopProgram(ByVal ok As Boolean) As Boolean
        Report2.Oper = "StopProgram"
        If ok = False Then
            Report2.Md = 0
        End If
        Dim mNC As Integer
        Dim i As Integer
        Dim bit As Integer

        If Report2.CommError Then
            Report2.Md = 0
            ResAll(gRes.ErrorByUnTouch)
            Report2.Color = gColor.ErrorByTouch
            Report()
            NandDriver.PowerOff()
            If Report2.RunByRetry > 0 Then Report2.RunByRetry = 0
            Return False
        End If

        If mCancel Then
            Report2.Md = 0
            For i = 0 To 7
                Report2.Tip(i) = "用户取消"
            Next
            Report2.TipAll = Lang("用户取消", "User Cancel")
            Report2.ProgText = Report2.TipAll
            Report2.Info = Lang("用户取消", "User Cancel") & "   (" & Now.ToString & ")"
            Report2.Log = Lang("编程器主机", "Programmer") & (Report2.AppId + 1).ToString & " " & Report2.Info
            ResAll(gRes.ErrorByUnTouch)
            Report2.Color = gColor.Cancel
            Report()
            NandDriver.PowerOff()
            If Report2.RunByRetry > 0 Then Report2.RunByRetry = 0

            Return False
        End If

        ' mNC is the mask of all sockets. For example, mDev.Md=8 gives 255, so MdStart And (255 -
        ' Md) picks the started sockets that failed, and these get the failure LED.
        mNC = Pow(2, mDev.Md) - 1
        NandDriver.LedOn(Report2.Md, Report2.MdStart And (mNC - Report2.Md), 2)
        If mOpt.Beep Then

            If Report2.Md = 0 Then
                Beep()
                NandDriver.BeepError()
            Else
                NandDriver.BeepGood()
            End If
        End If

        Try
            Dim cidValMain(mDev.Md - 1) As String
            ' When both ID checks are on, each CID moves to mCidOld and mCid is cleared. Only
            ' sockets that passed contribute their CID to the log line, and the others send "X".
            ' The line is sent only in mass or automatic runs with at least one pass.
            If mAppIni.CheckId And mAppIni.CheckUid Then
                For i = 0 To mDev.Md - 1
                    bit = Pow(2, i)
                    cidValMain(i) = "X"
                    mCidOld(i) = ""
                    If Report2.MdNc And bit Then
                        mCid(i) = ""
                    Else
                        mCidOld(i) = mCid(i)
                        If Report2.Md And Report2.MdStart And bit Then
                            cidValMain(i) = mCid(i)
                        End If
                        mCid(i) = ""
                    End If
                Next
                If Report2.Md > 0 Then
                    If Report2.OperByUpMain = "MassProgram" Or Report2.OperByUpMain = "AutoProgram" Then
                        ReportMainSaveLogCid(cidValMain)
                    End If
                End If
            End If

            ' Results are derived purely from the final mask: Nothing for disabled sockets, Pass
            ' for sockets both active and started, and Fail otherwise.
            For i = 0 To mDev.Md - 1
                bit = Pow(2, i)
                If Report2.MdNc And bit Then
                    Report2.Res(i) = gRes.Nothing
                Else
                    If Report2.Md And Report2.MdStart And bit Then
                        Report2.Res(i) = gRes.Pass
                    Else
                        Report2.Res(i) = gRes.Fail
                    End If
                End If
            Next i
            ' Elapsed seconds are counted from TotalTimes, which StartProgram last set after the
            ' contact checks.
            Report2.Times = (My.Computer.Clock.TickCount - Report2.TotalTimes) / 1000
            Report2.Oper = "StopProgram"
            Report()

            '显示状态
            Dim showStr As String
            showStr = mOperByUpMain
            If Report2.Md > 0 Then
                showStr += Lang("完成", "Complete")
            Else
                showStr += Lang("失败", "Failed")
            End If

            Report2.TipAll = showStr
            Report2.ProgText = Report2.TipAll
            Report2.Times = (My.Computer.Clock.TickCount - Report2.TotalTimes) / 1000
            Report2.Info = showStr & CalcAdStatus() & Lang(", 总耗时 ", ", Elapsed Time ") & Format(Report2.Times, "#0.00") & "s" & "   (" & Now.ToString & ")"
            If Report2.MassMode Then Report2.Log = Lang("编程器主机", "Programmer") & (Report2.AppId + 1).ToString & " " & Report2.Info

            Report2.Color = gColor.No1
            If Report2.Md <> 0 Then Report2.Prog = 100
            Report2.Oper = "DisplayInfo"
            Report()
            If Report2.RunByRetry > 0 Then Report2.RunByRetry = 0

            NandDriver.PowerOff()
            NandDriver.CheckForUnTouch(0)

            Return True
        Catch ex As Exception
            Report2.Md = 0
            ReportError(Lang("操作错误", "Oper Error"), mOperByUpMain & " Error[ESP000]：" & vbCrLf & ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Only powers on again, and a failure clears the mask and reports ETL004.
    ''' </summary>
    Friend Function CheckTouchLast(ByVal power As Boolean) As Boolean

        If Not PowerOn(False) Then
            Report2.Md = 0
            ReportError(Lang("检查错误", "Check Error"), Lang("检查器件接触错误(ETL004)", "Check device error(ETL004)"))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Tries the adapter check up to four times, 100 ms apart. When no attempt passes, the For loop
    ''' leaves i at 4, which is why i &gt; 3 signals failure. In mass mode this also sets
    ''' mErrorByAdapter.
    ''' </summary>
    Friend Function CheckForTouchSub(ByVal smd As Integer) As Boolean
        Report2.Oper = "CheckAd"
        Dim mdtemp As Integer = smd
        Dim resdl As gRes
        Dim i As Integer
        For i = 0 To 3
            resdl = NandDriver.CheckForTouch(0, smd)
            Report2.Md = smd
            If resdl = gRes.Pass Then
                Exit For
            End If
            Thread.Sleep(100)
        Next
        If i > 3 Then
            If Report2.MassMode Then
                Report2.Oper = "ErrorByAdapter"
                ReportError(Lang("操作终止", "Oper Stop"), Lang("检测到适配器错误(ECF001), MD=" & Hex(mdtemp) & "/" & Hex(smd) & "/" & resdl.ToString & ", 将禁用编程器...", "Adapter error detected(ECF001)"))
                Report2.Oper = "Programming"
                mErrorByAdapter = True
            Else
                ReportError(Lang("操作终止", "Oper Stop"), Lang("检测到适配器错误(ECF002), MD=" & Hex(mdtemp) & "/" & Hex(smd) & "/" & resdl.ToString & ", 请重新选择器件型号或者更换有效适配器...", "Adapter error detected(ECF002)"))
            End If
            Report2.Md = 0
            Return False
        End If
        Return True
    End Function

#End Region

End Class
