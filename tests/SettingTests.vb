Imports GALNEVIA
Imports UP2013Module

''' <summary>
''' The settings dialog as the main window opens it, and the ini file that the jobs read.
''' </summary>
Public Class SettingTests
    ''' <summary>
    ''' Builds the ini path from the GCBASEPATH environment variable plus an INI folder, so every
    ''' helper and test reads the same file the app writes.
    ''' </summary>
    Private Shared Function IniFile() As String
        Return Path.Combine(Environment.GetEnvironmentVariable("GCBASEPATH"), "INI", "GALNEVIA.ini")
    End Function
    ''' <summary>
    ''' Checks for an exact whole line, so "AdNo=2" will not match "AdNo=20" or a line with spaces.
    ''' A missing file gives False instead of throwing.
    ''' </summary>
    Private Shared Function IniHas(ByVal line As String) As Boolean
        Return File.Exists(IniFile) AndAlso File.ReadAllLines(IniFile).Contains(line)
    End Function
    ''' <summary>Opens 设置算法, acts on the dialog, and returns when it has closed.</summary>
    Private Shared Sub Setting(ByVal f As FormApp, ByVal act As Action(Of FormSetting))
        ' The handler is registered before the click that opens the dialog, so it is in place when
        ' the dialog shows.
        Base.OnDialog(Of FormSetting)(act)
        f.tsbCommonSettingApp.PerformClick()
    End Sub
    ''' <summary>Clicks a preset button and answers its question with Yes.</summary>
    Private Shared Sub Preset(ByVal b As Button)
        ' This follows the same order as Setting: the Yes answer is registered first, then the
        ' preset is clicked.
        Base.OnDialog(Of FormMsg)(Sub(m) m.ButtonYes.PerformClick())
        b.PerformClick()
    End Sub

    <Fact>
    Public Sub OkWritesTheIniThatTheNextJobRuns()
        Dim f As FormApp = Base.StartApp()
        ' The first OK creates the ini, so the ReadAllText below has a file to edit.
        Setting(f, Sub(d) d.ButtonOk.PerformClick())
        ' This edits the file on disk behind the dialog. The assert on BadBlockMarkValue=16 then
        ' shows that the next OK kept the value read from the file rather than writing its own.
        File.WriteAllText(IniFile, File.ReadAllText(IniFile).Replace("BadBlockMarkValue=0", "BadBlockMarkValue=16"))
        Setting(f, Sub(d)
                       d.ComboBoxAdNo.SelectedIndex = 2
                       d.ButtonOk.PerformClick()
                   End Sub)
        ' SelectedIndex 2 is written as AdNo=2, so the index is stored as is.
        Assert.True(IniHas("AdNo=2"))
        Assert.True(IniHas("BadBlockMarkValue=16"))
        Assert.Contains("烧录设置与选项如下", f.txtInfo.Text)
        ' Gives the program job a buffer image to burn.
        File.WriteAllBytes(Path.Combine(Environment.GetEnvironmentVariable("GCBASEPATH"), "BUF", "Buffer0.buf"), JobTests.Image())
        f.tsbNormalAutoProgram.PerformClick()
        ' Passes txtInfo as the failure message, so a timeout shows what the job printed.
        Assert.True(Base.WaitFor(Function() f.txtInfo.Text.Contains("烧录完成 (#2=OK)")), f.txtInfo.Text)
        ' "Each byte" is kept as -1 through the next showing.
        File.WriteAllText(IniFile, File.ReadAllText(IniFile).Replace("BadBlockMarkAddr=2048", "BadBlockMarkAddr=-1"))
        Setting(f, Sub(d) d.ButtonOk.PerformClick())
        Assert.True(IniHas("BadBlockMarkAddr=-1"))
    End Sub

    <Fact>
    Public Sub WithAlarmAJobRunsOnlyAfterOk()
        Dim f As FormApp = Base.StartApp()
        ' With the alarm on, clicking a job first shows the settings dialog, which is why OnDialog
        ' is set up without calling Setting.
        f.CheckBoxAlarm.Checked = True
        Dim view As String = Nothing
        Base.OnDialog(Of FormSetting)(Sub(d)
                                          view = d.ComboBoxAdNo.Text
                                          d.ButtonCancel.PerformClick()
                                      End Sub)
        f.tsbNormalCheckFlashId.PerformClick()
        ' A cancelled dialog stops the job, and no ini is written.
        Assert.DoesNotContain("检查器件……", f.txtInfo.Text)
        Assert.False(File.Exists(IniFile))
        ' After OK the same click runs the check, numbered #1.
        Base.OnDialog(Of FormSetting)(Sub(d) d.ButtonOk.PerformClick())
        f.tsbNormalCheckFlashId.PerformClick()
        Assert.True(Base.WaitFor(Function() f.txtInfo.Text.Contains("检查完成 (#1=OK")), f.txtInfo.Text)
    End Sub

    <Fact>
    Public Sub DefaultThenOkRestoresTheDefaults()
        Dim f As FormApp = Base.StartApp()
        Setting(f, Sub(d)
                       d.ComboBoxAdNo.SelectedIndex = 3
                       d.ButtonOk.PerformClick()
                   End Sub)
        Assert.True(IniHas("AdNo=3"))
        Setting(f, Sub(d)
                       ' Default brings AdNo back to 0 only once OK saves it.
                       d.ButtonDefault.PerformClick()
                       d.ButtonOk.PerformClick()
                   End Sub)
        Assert.True(IniHas("AdNo=0"))
    End Sub

    <Fact>
    Public Sub PresetsSetTheFlow()
        Dim f As FormApp = Base.StartApp()
        Setting(f, Sub(d)
                       Preset(d.ButtonReProgramSetting)
                       d.ButtonOk.PerformClick()
                   End Sub)
        ' And evaluates every IniHas call, but the result matches AndAlso.
        Assert.True(IniHas("Blank=False") And IniHas("EraseAll=True") And IniHas("Program=True") And IniHas("Verify=True"))
        Assert.Contains("选择【重烧设置】", f.txtInfo.Text)
        Setting(f, Sub(d)
                       Preset(d.ButtonNewProgramSetting)
                       d.ButtonOk.PerformClick()
                   End Sub)
        Assert.True(IniHas("Blank=True") And IniHas("BlankErase=False") And IniHas("EraseAll=False") And IniHas("Program=True"))
        Setting(f, Sub(d)
                       Preset(d.ButtonQcVerifySetting)
                       d.ButtonOk.PerformClick()
                   End Sub)
        Assert.True(IniHas("Blank=False") And IniHas("EraseAll=False") And IniHas("Program=False") And IniHas("Verify=True"))
        Setting(f, Sub(d)
                       Preset(d.ButtonSwBitBySetting)
                       d.ButtonOk.PerformClick()
                   End Sub)
        Assert.True(IniHas("SwBit=0") And IniHas("IntEccEnable=True"))
    End Sub

    <Fact>
    Public Sub CheckAppIniRefusesAnEmptyFlowAndTooManyBadBlocks()
        Dim f As FormApp = Base.StartApp()
        Dim warned As New List(Of String)
        ' OK should be refused: the FormInfo warning is recorded and closed, and the dialog must
        ' still be visible. Cancel then closes it, so Setting returns and nothing is saved.
        Dim refuse As Action(Of FormSetting) = Sub(d)
                                                   Base.OnDialog(Of FormInfo)(Sub(w)
                                                                                  warned.Add(w.LabelInfo.Text)
                                                                                  w.ButtonOk.PerformClick()
                                                                              End Sub)
                                                   d.ButtonOk.PerformClick()
                                                   Assert.True(d.Visible)
                                                   d.ButtonCancel.PerformClick()
                                               End Sub
        Setting(f, Sub(d)
                       ' Clears four of the flow steps so that only CheckId is left.
                       For Each c As CheckBox In {d.CheckBoxErase, d.CheckBoxProgram, d.CheckBoxCheckBadBlock, d.CheckBoxVerify}
                           c.Checked = False
                       Next
                       ' Answers Yes to the question that unchecking CheckId raises, which leaves
                       ' no step selected.
                       Base.OnDialog(Of FormMsg)(Sub(m) m.ButtonYes.PerformClick())
                       d.CheckBoxCheckId.Checked = False
                       refuse(d)
                   End Sub)
        Setting(f, Sub(d)
                       d.CheckBoxStopByBadBlockCount.Checked = True
                       ' A bad-block limit of 17 with stop-by-count on is the second case refused.
                       d.ComboBadBlockMaxCound.Text = "17"
                       refuse(d)
                   End Sub)
        ' warned holds the texts in call order: first the empty flow, then the bad-block setting.
        Assert.Contains("没有选择烧录流程", warned(0))
        Assert.Contains("设置错误在", warned(1))
        ' Both dialogs ended in Cancel, so no ini exists.
        Assert.False(File.Exists(IniFile))
    End Sub
End Class
