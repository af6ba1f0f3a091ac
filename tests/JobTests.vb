Imports GALNEVIA

''' <summary>
''' The device jobs, each started through ClassApp as the main window starts it, on the simulated
''' chips of a fresh base folder (sockets 1-4 hold a chip, 5-8 are empty; chip 2 has bad block 5).
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' One block is 64 pages of 2112 bytes (2048 main and 64 spare): 64 × 2112 = 135168.
    ''' </summary>
    Public Const BlockLen As Integer = 135168

    ''' <summary>ClassApp as FormApp joins it: the connect, then the options set after it.</summary>
    Friend Delegate Sub IniEdit(ByRef a As ModuleApp.AppIniStructure)
    ''' <summary>
    ''' Opens a fresh base, connects ClassApp and collects every report split on "//". Field 4 is
    ''' the message text read by WaitLine and Log, and field 1 is the report kind.
    ''' </summary>
    Friend Class Session
        Public ReadOnly App As New ClassApp
        Public ReadOnly Reports As New List(Of String())
        Public ReadOnly BasePath As String
        Public Sub New(Optional ByVal edit As Func(Of String, String) = Nothing)
            BasePath = Base.Fresh(edit)
            AddHandler App.ReportApp, Sub(r)
                                          ' The event may be raised on the job's thread, so every
                                          ' reader of Reports locks it as well.
                                          SyncLock Reports
                                              Reports.Add(Split(r, "//"))
                                          End SyncLock
                                      End Sub
            App.GetDev(True)
            App.GetOpt(True)
            App.GetAppIni(True)
            App.GetDat(True)
            ' Assigning Opt to itself runs the setter, as the main window does once it has
            ' connected.
            App.Opt = App.Opt
        End Sub
        ''' <summary>Writes the ini from the built-in defaults, changed by edit.</summary>
        Public Sub Ini(ByVal edit As IniEdit)
            Dim a As ModuleApp.AppIniStructure
            Dim o = App.Opt
            ' Filling a from the built-in defaults before the edit writes a complete ini. Jobs see
            ' it only after the reread that Run does.
            ReadAppIni(True, a, App.Dev, o, "")
            edit(a)
            WriteAppIni(a, Path.Combine(BasePath, "INI", "GALNEVIA.ini"))
        End Sub
        ''' <summary>Starts the job as the toolbar does (ini reread, then FlashDoWork); returns its last line.</summary>
        Public Function Run(ByVal oper As String) As String
            Dim n As Integer
            SyncLock Reports
                ' n is taken before the job starts, so WaitLine skips lines from earlier jobs. The
                ' line holding "总耗时" is the job's last, and it starts with the result header and
                ' the socket list.
                n = Reports.Count
            End SyncLock
            App.GetAppIni(True)
            App.FlashDoWork(oper)
            Return WaitLine(n, "总耗时")
        End Function
        ''' <summary>
        ''' Polls every 20 ms, rescanning from index from on each pass, and returns the first
        ''' matching message trimmed. It returns "timeout" after the given seconds, which default to
        ''' 120.
        ''' </summary>
        Public Function WaitLine(ByVal from As Integer, ByVal text As String, Optional ByVal seconds As Integer = 120) As String
            Dim t As DateTime = DateTime.Now.AddSeconds(seconds)
            While DateTime.Now < t
                SyncLock Reports
                    For i As Integer = from To Reports.Count - 1
                        If Reports(i)(4).Contains(text) Then Return Reports(i)(4).Trim
                    Next
                End SyncLock
                Threading.Thread.Sleep(20)
            End While
            Return "timeout"
        End Function
        Public ReadOnly Property Log As String
            Get
                SyncLock Reports
                    ' Joins the messages of the whole session, so a Contains on Log can also match
                    ' a line left by an earlier job.
                    Return String.Join(vbLf, Reports.Select(Function(r) r(4)))
                End SyncLock
            End Get
        End Property
        Public Function Buf(ByVal name As String) As String
            Return Path.Combine(BasePath, "BUF", name)
        End Function
    End Class

    ''' <summary>An image of the whole chip: data in every page's main area, the spare areas FF.</summary>
    Public Shared Function Image(Optional ByVal seed As Integer = 1, Optional ByVal blocks As Integer = 32) As Byte()
        ' A fixed seed gives the same bytes each time. Then every page's bytes 2048 to 2111 are
        ' set to FF; for page 1, that is bytes 4160 to 4223.
        Dim data(blocks * BlockLen - 1) As Byte
        Dim r As New Random(seed)
        r.NextBytes(data)
        For p As Integer = 0 To blocks * 64 - 1
            For k As Integer = 2048 To 2111
                data(p * 2112 + k) = &HFF
            Next
        Next
        Return data
    End Function
    Public Shared Function Blocks(ByVal data() As Byte, ByVal first As Integer, ByVal count As Integer) As Byte()
        ' Slices whole blocks. For example, Blocks(img, 0, 31) gives the first 31 × 135168 bytes.
        Return data.Skip(first * BlockLen).Take(count * BlockLen).ToArray
    End Function

    ''' <summary>
    ''' Results expected on the sample base: chips in sockets 1 to 4, nothing in 5 to 8.
    ''' </summary>
    Const Fresh4 As String = "(#1=OK, #2=OK, #3=OK, #4=OK, #5=NG, #6=NG, #7=NG, #8=NG)"

    <Fact>
    Public Sub CheckIdReadsIdsAndUidsAndFindsTheBadBlock()
        Dim s As New Session
        Assert.StartsWith("检查完成 " & Fresh4, s.Run("CheckId"))
        For i As Integer = 1 To 4
            Assert.Contains("适配器#" & i & ": 读取器件正确标识 MID=A1, DID=E17F", s.Log)
            ' Each chip's UID differs only in its last digit, which equals its socket number.
            Assert.Contains("UID=0A1B2C3D4E5F60718293A4B5C6D7E80" & i, s.Log)
        Next
        Assert.Contains("适配器#5: 检查器件错误[ERD0003]", s.Log)
        ' Socket 5 is empty and fails the ID check, while chip 2 still passes with its one bad
        ' block, listed in hex.
        Assert.Contains("#2: 检测到芯片坏块数目共 1块: 5h.", s.Log)
    End Sub

    <Fact>
    Public Sub CheckIdRefusesAChipOfAnotherId()
        ' Changing chip 3's ID in G0.DAT leaves its socket holding a chip of another ID, which the
        ' check refuses with ERD0004.
        Dim s As New Session(Function(g) g.Replace("Chip3=00A1E17F", "Chip3=00A1E27F"))
        Assert.StartsWith("检查完成 (#1=OK, #2=OK, #3=NG, #4=OK", s.Run("CheckId"))
        Assert.Contains("适配器#3: 检查器件错误[ERD0004]", s.Log)
    End Sub

    <Fact>
    Public Sub TooManyBadBlocksDropTheChip()
        ' The default limit is blocks / 50 = 1 bad block.
        Dim s As New Session(Function(g) g.Replace("E804|", "E804|3,9"))
        Assert.StartsWith("检查完成 (#1=OK, #2=OK, #3=OK, #4=NG", s.Run("CheckId"))
        Assert.Contains("适配器#4: 操作停止(ECB002)", s.Log)
        ' With every chip over the limit the scan fails, and so does the check.
        s = New Session(Function(g) g.Replace("E801|", "E801|3,9").Replace("E802|5", "E802|5,9").Replace("E803|", "E803|3,9").Replace("E804|", "E804|3,9"))
        Assert.StartsWith("检查失败", s.Run("CheckId"))
        ' The pause gives any late report time to arrive before checking that no report of kind
        ' GetOptFromApp came.
        Threading.Thread.Sleep(500)
        Assert.DoesNotContain(s.Reports.ToArray, Function(r) r(1) = "GetOptFromApp")
    End Sub

    <Fact>
    Public Sub BlankFlashPassesFreshChipsAndFailsProgrammedOnes()
        Dim s As New Session
        Assert.StartsWith("查空完成 " & Fresh4, s.Run("BlankFlash"))
        File.WriteAllBytes(s.Buf("Buffer0.buf"), Image())
        ' Programming the random image clears bits on every chip, so all four then fail the blank
        ' check.
        s.Run("ProgramFlash")
        Assert.StartsWith("查空失败 (#1=NG, #2=NG, #3=NG, #4=NG", s.Run("BlankFlash"))
    End Sub

    <Fact>
    Public Sub BlankCheckAllowsTheBitFlipTolerance()
        ' SwBit 1 in 528 bytes: one cleared bit is still blank, two in one sector are not.
        Dim s As New Session
        Dim data(BlockLen - 1) As Byte
        For i As Integer = 0 To data.Length - 1
            data(i) = &HFF
        Next
        ' Bytes 100 and 200 both fall in the first 528-byte sector. The first run has one cleared
        ' bit there and stays blank, and the second has two and fails.
        data(100) = &HFE
        File.WriteAllBytes(s.Buf("Buffer0.buf"), data)
        Assert.StartsWith("编程完成 " & Fresh4, s.Run("ProgramFlash"))
        Assert.StartsWith("查空完成 " & Fresh4, s.Run("BlankFlash"))
        data(200) = &HFE
        File.WriteAllBytes(s.Buf("Buffer0.buf"), data)
        s.Run("ProgramFlash")
        Assert.StartsWith("查空失败", s.Run("BlankFlash"))
    End Sub

    <Fact>
    Public Sub EraseFlashLeavesProgrammedChipsBlank()
        Dim s As New Session
        File.WriteAllBytes(s.Buf("Buffer0.buf"), Image())
        s.Run("ProgramFlash")
        Assert.StartsWith("擦除完成 " & Fresh4, s.Run("EraseFlash"))
        Assert.StartsWith("查空完成 " & Fresh4, s.Run("BlankFlash"))
        ' The bad block was skipped: it is still found bad.
        s.Run("CheckId")
        ' The erase left block 5 of chip 2 alone, so the check finds it bad again.
        Assert.Contains("#2: 检测到芯片坏块数目共 1块: 5h.", s.Log)
    End Sub

    <Fact>
    Public Sub ProgramFlashThenReadFlashGivesTheImageBack()
        Dim s As New Session
        Dim img() As Byte = Image()
        File.WriteAllBytes(s.Buf("Buffer0.buf"), img)
        Assert.StartsWith("编程完成 " & Fresh4, s.Run("ProgramFlash"))
        Assert.Contains("适配器#2: 跳过芯片坏块数目共 1块: 5h.", s.Log)
        ' The ini default AdNoOnce 0 reads socket 1.
        File.Delete(s.Buf("Buffer0.buf"))
        Assert.StartsWith("读取完成 (#1=OK)", s.Run("ReadFlash"))
        Assert.Equal(img, File.ReadAllBytes(s.Buf("Buffer0.buf")))
        ' Socket 2 skipped its bad block: its good blocks hold the image in order.
        s.Ini(Sub(ByRef a) a.AdNoOnce = 2)
        Assert.StartsWith("读取完成 (#2=OK)", s.Run("ReadFlash"))
        ' Chip 2 has 31 good blocks, so only image blocks 0 to 30 are compared with the first 31
        ' blocks read.
        Assert.Equal(Blocks(img, 0, 31), Blocks(File.ReadAllBytes(s.Buf("Buffer0.buf")), 0, 31))
    End Sub

    <Fact>
    Public Sub VerifyFlashFailsOnlyTheSocketWhoseDataDiffers()
        Dim s As New Session
        File.WriteAllBytes(s.Buf("Buffer0.buf"), Image())
        s.Run("ProgramFlash")
        Assert.StartsWith("校验完成 " & Fresh4, s.Run("VerifyFlash"))
        ' Another chip, still blank, in socket 3.
        File.WriteAllText(Path.Combine(s.BasePath, "DAT", "G0.DAT"), File.ReadAllText(Path.Combine(s.BasePath, "DAT", "G0.DAT")).Replace("E803|", "E8FF|"))
        s.App.GetDat(True)
        Assert.StartsWith("校验完成 (#1=OK, #2=OK, #3=NG, #4=OK", s.Run("VerifyFlash"))
    End Sub

    <Fact>
    Public Sub HardcopyDropsOnlyTheSocketOverItsPartLimit()
        ' Every block is written where it stands; chip 2's bad block 5 is over a limit of 0.
        Dim s As New Session
        File.WriteAllBytes(s.Buf("Buffer0.buf"), Image())
        s.Ini(Sub(ByRef a)
                  a.SkipBadBlockMode = ModuleApp.gBadBlockMode.Hardcopy
                  a.DataFileType = 3
                  a.BadBlockMaxByPart = True
              End Sub)
        ' The same socket fails the verify too, because chip 2 was dropped before it was written.
        Assert.StartsWith("编程完成 (#1=OK, #2=NG, #3=OK, #4=OK", s.Run("ProgramFlash"))
        Assert.StartsWith("校验完成 (#1=OK, #2=NG, #3=OK, #4=OK", s.Run("VerifyFlash"))
    End Sub

    <Fact>
    Public Sub HardcopyReadOfTheUserBlocksCountsThem()
        Dim s As New Session
        File.WriteAllBytes(s.Buf("Buffer0.buf"), Image())
        s.Run("ProgramFlash")
        s.Ini(Sub(ByRef a)
                  a.SkipBadBlockMode = ModuleApp.gBadBlockMode.Hardcopy
                  a.AccessUserBlocks = True
                  ' UserBlockEnd 15 counts from block 0, so 16 blocks are read and accessed.
                  a.UserBlockEnd = 15
              End Sub)
        Assert.StartsWith("读取完成 (#1=OK)", s.Run("ReadFlash"))
        Assert.Contains("已读取器件数据共:16块", s.Log)
        Assert.Contains("访问共:16块", s.Log)
    End Sub

    <Fact>
    Public Sub AutoProgramRunsTheWholeFlowOnFreshChips()
        Dim s As New Session
        File.WriteAllBytes(s.Buf("Buffer0.buf"), Image())
        Assert.StartsWith("烧录完成 " & Fresh4, s.Run("AutoProgram"))
        Assert.Contains("编程器件成功", s.Log)
        Assert.Contains("校验器件成功", s.Log)
    End Sub

    <Fact>
    Public Sub CancelEndsAJobAsTheUsersCancel()
        ' With contact checked and the empty sockets selected, the job waits for the chips.
        Dim s As New Session
        Dim o = s.App.Opt
        ' With contact checking on, the job stops at the contact check because sockets 5 to 8 are
        ' empty. Setting Cancel ends it as a user cancel.
        o.CheckTouch = True
        s.App.Opt = o
        Dim n As Integer = s.Reports.Count
        s.App.FlashDoWork("BlankFlash")
        Assert.Contains("检查接触", s.WaitLine(n, "检查接触"))
        s.App.Cancel = True
        Assert.StartsWith("用户取消", s.WaitLine(n, "用户取消"))
    End Sub

    <Fact>
    Public Sub MassProgramProgramsTheChipsPresentUntilCancel()
        Dim s As New Session
        File.WriteAllBytes(s.Buf("Buffer0.buf"), Image())
        Dim o = s.App.Opt
        o.MdNc = New Integer() {&HF0}
        s.App.Opt = o
        ' Run returns after the first pass's total-time line, but mass mode keeps going until
        ' Cancel is set. Cancel then reports that mass production has stopped.
        Assert.StartsWith("烧录完成 (#1=OK, #2=OK, #3=OK, #4=OK", s.Run("MassProgram"))
        Dim n As Integer = s.Reports.Count
        s.App.Cancel = True
        Assert.Contains("停止量产烧录", s.WaitLine(n, "停止量产烧录"))
    End Sub
End Class
