Imports GALNEVIA
Imports UP2013TOUCH
Imports UP2013EDIT

''' <summary>
''' The main window as the program builds it, against the simulated programmer.
''' </summary>
Public Class FormAppTests
    ''' <summary>
    ''' Returns the first open form of type T that is shown, or Nothing. Filtering on Visible skips
    ''' a form of that type that has been hidden, so WaitFor can poll it until the form appears
    ''' again.
    ''' </summary>
    Private Shared Function Visible(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible)
    End Function
    ''' <summary>
    ''' Reads GCBASEPATH at call time, so the path follows the fresh base folder that Base.Fresh set
    ''' up for the current test.
    ''' </summary>
    Private Shared Function Buf(ByVal name As String) As String
        Return Path.Combine(Environment.GetEnvironmentVariable("GCBASEPATH"), "BUF", name)
    End Function

    <Fact>
    Public Sub StartConnectsToTheProgrammer()
        Dim f As FormApp = Base.StartApp()
        ' After the connect, the device box names the simulated chip from the sample base, and the
        ' info log reports the programmer and both adapters as found.
        Assert.Contains("F50D1G41SIM", f.txtDevice.Text)
        Assert.Contains("找到编程器", f.txtInfo.Text)
        Assert.Contains("找到适配器1", f.txtInfo.Text)
        Assert.Contains("找到适配器2", f.txtInfo.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub TouchFormIgnoresBadContactOrCancels()
        Dim f As FormApp = Base.StartApp()
        ' With contact checking on, the check job opens FormTouch and waits. Pressing Ok hides the
        ' form with Ok set, so the job logs that the user ignored bad contact and still checks
        ' sockets 1 to 4.
        f.CheckBoxTouch.Checked = True
        f.tsbNormalCheckFlashId.PerformClick()
        Assert.True(Base.WaitFor(Function() Visible(Of FormTouch)() IsNot Nothing))
        Visible(Of FormTouch).ButtonOk.PerformClick()
        Assert.True(Base.WaitFor(Function() f.txtInfo.Text.Contains("检查完成 (#1=OK, #2=OK, #3=OK, #4=OK")), f.txtInfo.Text)
        Assert.Contains("用户操作忽略接触不良", f.txtInfo.Text)
        f.tsbNormalCheckFlashId.PerformClick()
        Assert.True(Base.WaitFor(Function() Visible(Of FormTouch)() IsNot Nothing))
        ' Cancel in the FormTouch stub only takes effect on the next Display call, which sets
        ' Cancel for the job to read. The job then ends with "用户取消".
        Visible(Of FormTouch).ButtonCancel.PerformClick()
        Assert.True(Base.WaitFor(Function() f.txtInfo.Text.Contains("用户取消")), f.txtInfo.Text)
    End Sub

    <Fact>
    Public Sub BufferEditorLoadsAFileIntoABuffer()
        Dim f As FormApp = Base.StartApp()
        Dim src As String = Path.GetTempFileName()
        File.WriteAllBytes(src, {1, 2, 3})
        ' The handler must be armed before the click. The edit button shows FormEdit as a blocking
        ' dialog, so PerformClick returns only after the timer tick has loaded the file and closed
        ' the form.
        Base.OnDialog(Of FormEdit)(Sub(e)
                                       e.TextFile.Text = src
                                       e.ButtonLoad.PerformClick()
                                       e.ButtonClose.PerformClick()
                                   End Sub)
        f.tsbCommonEditBuffer.PerformClick()
        ' NumericBuffer is left at 0, so the stub copies the file to Buffer0.buf and marks buffer
        ' 0 changed. The app reports the edit once the dialog closes.
        Assert.Contains("缓冲区已被编辑", f.txtInfo.Text)
        Assert.Equal(New Byte() {1, 2, 3}, File.ReadAllBytes(Buf("Buffer0.buf")))
    End Sub

    <Fact>
    Public Sub FileButtonFillsBufferZeroForProgramming()
        Dim f As FormApp = Base.StartApp()
        ' With MONO_IOMAP=all, E:\随机数据.bin is E:/随机数据.bin under the working folder.
        Directory.CreateDirectory("E:")
        Dim img() As Byte = JobTests.Image()
        File.WriteAllBytes(Path.Combine("E:", "随机数据.bin"), img)
        ' This button loads the fixed file into buffer 0 and writes Buffer0.par, whose first line
        ' ends in ",FullPar,0,0".
        f.ToolStripButton1.PerformClick()
        Assert.Equal(img, File.ReadAllBytes(Buf("Buffer0.buf")))
        Assert.EndsWith(",FullPar,0,0", File.ReadAllLines(Buf("Buffer0.par"))(0))
        f.tsbNormalProgramFlashAll.PerformClick()
        Assert.True(Base.WaitFor(Function() f.txtInfo.Text.Contains("编程完成 (#1=OK, #2=OK, #3=OK, #4=OK")), f.txtInfo.Text)
        ' With the default ini, the read reports socket 1 only and overwrites Buffer0.buf, which
        ' must equal the programmed image.
        f.tsbNormalReadFlashAll.PerformClick()
        Assert.True(Base.WaitFor(Function() f.txtInfo.Text.Contains("读取完成 (#1=OK)")), f.txtInfo.Text)
        Assert.Equal(img, File.ReadAllBytes(Buf("Buffer0.buf")))
        ' Removing the E: folder keeps later tests from finding the file there.
        Directory.Delete("E:", True)
    End Sub

    <Fact>
    Public Sub UsbRemoveAndAttach()
        Dim f As FormApp = Base.StartApp()
        ' The assertions follow Remove and Attach with no wait, so the app has handled the unplug
        ' and the replug by the time each call returns.
        CyUSB.USBDeviceList.Remove()
        Assert.Contains("断开编程器", f.txtInfo.Text)
        Assert.Equal("Demo", f.LabelUp.Text)
        CyUSB.USBDeviceList.Attach()
        ' Splitting on "准备就绪" gives one more piece than there are matches. The ready line from the
        ' start plus the one after the reattach give 3 pieces, so 2.
        Assert.Equal(2, Split(f.txtInfo.Text, "准备就绪").Length - 1)
    End Sub

    <Fact>
    Public Sub ChangedDatIsReread()
        Dim f As FormApp = Base.StartApp()
        Dim g As String = Path.Combine(Environment.GetEnvironmentVariable("GCBASEPATH"), "DAT", "G0.DAT")
        ' The new line gives socket 5 the same ID as the other chips and its own UID. The running
        ' app must notice the changed file on its own within 20 seconds and reread it.
        File.AppendAllText(g, "Chip5=00A1E17F|0A1B2C3D4E5F60718293A4B5C6D7E805|" & vbLf)
        Assert.True(Base.WaitFor(Function() f.txtInfo.Text.Contains("自动更新了L0.DAT, G0.DAT"), 20), f.txtInfo.Text)
        f.tsbNormalCheckFlashId.PerformClick()
        Assert.True(Base.WaitFor(Function() f.txtInfo.Text.Contains("检查完成 (#1=OK, #2=OK, #3=OK, #4=OK, #5=OK")), f.txtInfo.Text)
    End Sub

    <Fact>
    Public Sub OptionControlsReachTheProgrammer()
        Dim f As FormApp = Base.StartApp()
        f.CheckBoxShort.Checked = True
        f.nudVCCE.Value = 2.5D
        f.nudVCCQE.Value = 1.2D
        f.nudMA.Value = 150
        f.nudPulseNand.Value = 200
        ' A separate ClassDll reads the options back. The voltage boxes hold volts and reach the
        ' programmer as millivolts: 2.5 gives 2500 and 1.2 gives 1200.
        Dim d As New UP2013DLL.ClassDll
        d.GetOpt()
        Assert.True(d.Opt.CheckShort)
        Assert.Equal(2500, d.Opt.Vcce)
        Assert.Equal(1200, d.Opt.Vccqe)
        Assert.Equal(150, d.Opt.MaxMa)
        Assert.Equal(200, d.Opt.PulseNand)
        Assert.Equal(New CyUSB.USBDevice().USBAddress, d.Opt.UsbAddress)
    End Sub
End Class
