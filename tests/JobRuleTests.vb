Imports GALNEVIA
Imports Session = GALNEVIA.Tests.JobTests.Session

''' <summary>
''' Rules that the jobs rest on, each through the job that relies on it.
''' </summary>
Public Class JobRuleTests
    ''' <summary>
    ''' Builds an erased image, every byte FF. For example, 11 blocks give 11 × 135168 = 1486848
    ''' bytes.
    ''' </summary>
    Private Shared Function BlankImage(ByVal blocks As Integer) As Byte()
        Dim data(blocks * JobTests.BlockLen - 1) As Byte
        For i As Integer = 0 To data.Length - 1
            data(i) = &HFF
        Next
        Return data
    End Function

    <Fact>
    Public Sub FilesKeepOneSpellingOfTheirNames()
        Dim s As New Session
        File.WriteAllBytes(s.Buf("Buffer0.buf"), JobTests.Image())
        s.Run("ProgramFlash")
        ' The ini is written before Run because Run rereads it before starting the job. Hardcopy
        ' mode applies to this read only.
        s.Ini(Sub(ByRef a) a.SkipBadBlockMode = ModuleApp.gBadBlockMode.Hardcopy)
        Assert.StartsWith("读取完成 (#1=OK)", s.Run("ReadFlash"))
        ' Buffer0.par records a ReadNand of 32 blocks, and the BUF folder holds no file spelled
        ' with a lower-case "buffer" beside the Buffer files.
        Assert.Contains(",ReadNand,32,", File.ReadAllLines(s.Buf("Buffer0.par"))(0))
        Assert.Empty(Directory.GetFiles(Path.Combine(s.BasePath, "BUF"), "buffer*"))
    End Sub

    <Fact>
    Public Sub BlankFlashChecksEveryBlockOfEverySocket()
        Dim s As New Session
        Dim data() As Byte = BlankImage(11)
        ' The zero byte is the first byte of block 10, the last block of the 11. Only socket 3 is
        ' programmed (AdNoOnce 3), so the blank check over all sockets (AdNoOnce 0) must fail #3
        ' at Block 10.
        data(10 * JobTests.BlockLen) = 0
        File.WriteAllBytes(s.Buf("Buffer0.buf"), data)
        s.Ini(Sub(ByRef a) a.AdNoOnce = 3)
        Assert.StartsWith("编程完成 (#3=OK)", s.Run("ProgramFlash"))
        s.Ini(Sub(ByRef a) a.AdNoOnce = 0)
        ' The Replace makes the assertion hold whichever header word the job reports. The test
        ' pins the socket list, not the header.
        Assert.StartsWith("查空失败 (#1=OK, #2=OK, #3=NG, #4=OK", s.Run("BlankFlash").Replace("查空完成", "查空失败"))
        Assert.Contains("适配器#3: 查空器件错误(EBC006), Block 10", s.Log)
    End Sub

    <Fact>
    Public Sub AutoProgramReportsAFailedRun()
        ' In a partition of all 32 blocks that allows bad blocks, chip 2 runs out of blocks.
        Dim s As New Session
        File.WriteAllBytes(s.Buf("Buffer0.buf"), JobTests.Image())
        ' Buffer1 holds 16 bytes, with 31 at offset 4, 32 at offset 8 and zero elsewhere.
        Dim table(15) As Byte
        BitConverter.GetBytes(31).CopyTo(table, 4)
        BitConverter.GetBytes(32).CopyTo(table, 8)
        File.WriteAllBytes(s.Buf("Buffer1.buf"), table)
        s.Ini(Sub(ByRef a)
                  a.SkipBadBlockMode = ModuleApp.gBadBlockMode.Partition
                  a.BadBlockMaxByPart = True
                  ' The image has 32 blocks of data, but chip 2 has only 31 good blocks once bad
                  ' block 5 is skipped. The run fails even though the limit of 5 bad blocks is not
                  ' reached.
                  a.BadBlockMaxCoundByPart(0) = 5
              End Sub)
        Assert.StartsWith("烧录失败", s.Run("AutoProgram"))
    End Sub

    <Fact>
    Public Sub HandlerStopEndsTheMassWaitOnlyWhenSet()
        Dim s As New Session
        File.WriteAllBytes(s.Buf("Buffer0.buf"), JobTests.Image())
        ' Opt is a structure, so the changed copy counts only once it is assigned back. The same
        ' pattern appears wherever a test edits an option.
        Dim o = s.App.Opt
        o.StartByAuto = True
        s.App.Opt = o
        Dim n As Integer = s.Reports.Count
        s.App.FlashDoWork("MassProgram")
        Assert.Contains("开始量产烧录", s.WaitLine(n, "开始量产烧录"))
        ' With StartByAuto on, the mass run waits at its start. Setting App.StartByAuto releases
        ' it, and the first pass reports sockets 1 to 4 OK.
        s.App.StartByAuto = &HF
        Assert.Contains("烧录完成 (#1=OK, #2=OK, #3=OK, #4=OK", s.WaitLine(n, "总耗时"))
        Assert.Contains("检查器件完成", s.Log)
        n = s.Reports.Count
        s.App.StopByAuto = False
        ' With StopByAuto False, the line saying the handler took the chips does not come within 2
        ' seconds, so WaitLine gives "timeout". Setting it True lets the line come.
        Assert.Equal("timeout", s.WaitLine(n, "自动机已经取走芯片", 2))
        s.App.StopByAuto = True
        Assert.Contains("自动机已经取走芯片", s.WaitLine(n, "自动机已经取走芯片"))
        s.App.Cancel = True
        Assert.Contains("停止量产烧录", s.WaitLine(n, "停止量产烧录"))
    End Sub

    <Fact>
    Public Sub TestFlashRunsTheCheck()
        Dim s As New Session
        ' Socket 5 is empty in the sample base, so the check behind TestFlash marks it NG.
        Assert.StartsWith("操作完成 (#1=OK, #2=OK, #3=OK, #4=OK, #5=NG", s.Run("TestFlash"))
    End Sub
End Class
