' Backs a settings dialog for a flash-programming algorithm. On Load it reads the ini into
' mAppIni, mDev and mOpt, then fills the About page and the controls. On OK it checks, saves and
' writes the ini, then reports a text summary of the settings. Most checkbox and combo handlers
' ask for confirmation before a risky change and undo it if the user declines. They share one
' mBusy flag: while it is set, handlers fired by code (loading, presets, reverts) skip their
' prompts, so one change never opens nested dialogs.
Imports UP2013Module.ModuleDLL
Imports UP2013Module.Msg
Imports UP2013Module.ModuleIni
#If CfgName = "8G_ECC60" Then
Imports Module848Pro '并口
#End If

Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form

    '全局变量

    Sub ReportSetting()
        ' Builds the summary one line per setting, with group box captions as section headings.
        ' Most values come from mAppIni, which ButtonOk_Click has just saved, but some come
        ' straight from the current controls.
        Dim s As String = gcAppName & " (" & gcAppVersion & ") 烧录设置与选项如下：" & vbCrLf
        s = s & GroupBoxFlow.Text & "：" & vbCrLf
        s = s & "    " & LabelProNo.Text & " = " & ComboBoxProNo.Text & vbCrLf
        ' AdNo 0 is reported as the word for "all" instead of the number 0.
        If mAppIni.AdNo = 0 Then
            s = s & "    " & LabelAdNo.Text & " = 全部" & vbCrLf
        Else
            s = s & "    " & LabelAdNo.Text & "  = " & mAppIni.AdNo.ToString & vbCrLf
        End If
        s = s & "    " & CheckBoxCheckId.Text & " = " & CStr(mAppIni.CheckId) & vbCrLf
        s = s & "        " & CheckBoxCheckUid.Text & " = " & CheckBoxCheckUid.Checked.ToString & vbCrLf
        s = s & "    " & CheckBoxCheckBadBlock.Text & " = " & CStr(mAppIni.CheckBadBlock) & ", " & CheckBoxCheckBadBlockByOne.Text & " = " & CStr(mAppIni.CheckBadBlockByOne) & vbCrLf
        s = s & "    " & CheckBoxBlank.Text & " = " & CStr(mAppIni.Blank) & vbCrLf
        ' Exactly one of the two radio captions is reported True; BlankErase decides which one.
        If mAppIni.BlankErase Then
            s = s & "        " & RadioButtonBlankStop.Text & " = False" & vbCrLf
            s = s & "        " & RadioButtonBlankErase.Text & " = True" & vbCrLf
        Else
            s = s & "        " & RadioButtonBlankStop.Text & " = True" & vbCrLf
            s = s & "        " & RadioButtonBlankErase.Text & " = False" & vbCrLf
        End If
        s = s & "    " & CheckBoxErase.Text & " = " & mAppIni.EraseAll & vbCrLf
        s = s & "        " & CheckBoxEraseCheckBadBlock.Text & " = " & CStr(mAppIni.EraseCheckBadBlock) _
                      & ", " & CheckBoxEraseCheckBadBlockByOne.Text & " = " & CStr(mAppIni.EraseCheckBadBlockByOne) & vbCrLf
        s = s & "        " & CheckBoxEraseBlank.Text & " = " & CStr(mAppIni.EraseBlank) & vbCrLf
        s = s & "    " & CheckBoxProgram.Text & " = " & CStr(mAppIni.Program) & vbCrLf
        s = s & "        " & CheckBoxProgramVerify.Text & " = " & CStr(mAppIni.ProgramVerify) & vbCrLf
        s = s & "    " & CheckBoxVerify.Text & " = " & CStr(mAppIni.Verify) & vbCrLf

        ' The erase-last line is added only when the app name contains "eraselast" in any letter
        ' case, because LCase folds the name first.
        If InStr(LCase(gcAppName), "eraselast") > 0 Then
            s = s & "    " & CheckBoxEraseLast.Text & " = " & CStr(mAppIni.EraseLast) & "，擦除次数 = " & ComboBoxEraseLastCount.Text & vbCrLf
        End If

        s = s & GroupBoxOptions.Text & "：" & vbCrLf
        ' Optional lines are reported only when their panels are visible, so the summary matches
        ' what the user could see.
        If PanelOptionUid.Visible Then
            s = s & "    " & CheckBoxStopByCId.Text & " = " & CheckBoxStopByCId.Checked.ToString & vbCrLf
        End If
        s = s & "    " & CheckBoxStopByGoodBlocks.Text & " = " & CStr(CheckBoxStopByGoodBlocks.Checked) & vbCrLf
        s = s & "    " & CheckBoxStopByBadBlockCount.Text & " = " & CStr(CheckBoxStopByBadBlockCount.Checked) & vbCrLf
        s = s & "    " & CheckBoxStopBySwapBits.Text & " = " & CStr(CheckBoxStopBySwapBits.Checked) & vbCrLf
        s = s & "    " & CheckBoxAccessUserBlocks.Text & " = " & CStr(CheckBoxAccessUserBlocks.Checked) & vbCrLf
        If PanelOptionBlankWrite.Visible Then
            s = s & "    " & CheckBoxWriteBlankBlock.Text & " = " & CStr(CheckBoxWriteBlankBlock.Checked) & vbCrLf
        End If

        s = s & GroupBoxSetting.Text & "：" & vbCrLf
        s = s & "    " & LabelSkipBadBlockMode.Text & " = " & ComboBoxSkipBadBlockMode.Text & vbCrLf
        s = s & "    " & LabelUserBlock.Text & " = " & mAppIni.UserBlockStart.ToString & " - " & mAppIni.UserBlockEnd.ToString & vbCrLf
        s = s & "    " & LabelGoodBlocks.Text & " = " & mAppIni.GoodBlockStart(0).ToString & " - " & mAppIni.GoodBlockEnd(0).ToString & vbCrLf
        ' When the stored address is -1, the combo box text is reported as typed, not as a number.
        If mAppIni.BadBlockMarkAddr = -1 Then
            s = s & "    " & LabelBadBlockMarkAddr.Text & " = " & ComboBadBlockMarkAddr.Text & vbCrLf
        Else
            s = s & "    " & LabelBadBlockMarkAddr.Text & " = " & mAppIni.BadBlockMarkAddr.ToString & vbCrLf
        End If
        If mAppIni.BadBlockMarkValue = -1 Then
            s = s & "    " & LabelBadBlockMarkValue.Text & " = " & ComboBadBlockMarkValue.Text & vbCrLf
        Else
            ' CByte needs the stored mark value to be in 0..255; a value outside that range throws
            ' OverflowException before Hex00 formats it.
            s = s & "    " & LabelBadBlockMarkValue.Text & " = " & ModuleCommon.Hex00(CByte(mAppIni.BadBlockMarkValue)) & vbCrLf
        End If
        s = s & "    " & LabelBadBlockMaxCound.Text & " = " & mAppIni.BadBlockMaxCound.ToString & vbCrLf
        If CheckBoxBadBlockMaxByPart.Visible And CheckBoxBadBlockMaxByPart.Enabled Then
            s = s & "        " & CheckBoxBadBlockMaxByPart.Text & " = " & mAppIni.BadBlockMaxByPart.ToString & vbCrLf
        End If
        s = s & "    " & LabelSw.Text & " = " & mAppIni.SwBit.ToString & " / " & mAppIni.SwByte.ToString & vbCrLf
        If CheckBoxSwBitByPart.Visible And CheckBoxSwBitByPart.Enabled Then
            s = s & "        " & CheckBoxSwBitByPart.Text & " = " & mAppIni.SwBitByPart.ToString & vbCrLf
        End If
        s = s & "    " & CheckBoxIntEccEnable.Text & " = " & mAppIni.IntEccEnable.ToString
        ' The note is added only when all three hold: internal ECC is checked, at least one verify
        ' step is checked, and the device has a nonzero spare area size.
        If CheckBoxIntEccEnable.Checked And (CheckBoxVerify.Checked Or CheckBoxProgramVerify.Checked) And mDev.SizeNandSpare(0) > 0 Then
            s = s & " (校验操作将忽略 Internal ECC Code)"
        End If
        s = s & vbCrLf


        s = s & gcAppName & " (" & gcAppVersion & ") " & TabPageAuto.Text & "等参数如上。" & vbCrLf
        ' Drops the final vbCrLf, which is two characters, so the text does not end with an empty
        ' line.
        s = Strings.Left(s, s.Length - 2)

        ' Routes the text by mShowType. A "Mass" type writes the log and reports both Info and
        ' Log. A "CheckId" type only saves the log, with different flags. Any other type only
        ' reports Info. Mass is tested first, so a type containing both words takes the Mass
        ' route.
        If InStr(mShowType, "Mass") > 0 Then
            ReportSaveLog(s, False, True)
            mRep.Info = s
            mRep.Log = s
            mRep.Color = gColor.rgBlack
            Report()
        ElseIf InStr(mShowType, "CheckId") > 0 Then
            ReportSaveLog(s, True, False)
        Else
            mRep.Info = s
            mRep.Color = gColor.rgBlack
            Report()
        End If

    End Sub

    ''' <summary>
    ''' Builds the About text as plain strings. The release-note lines depend on gcAppName: an exact
    ''' match picks one history. The "EraseLast" test here is case-sensitive, unlike the LCase test
    ''' in ReportSetting.
    ''' </summary>
    Private Function GetAppAbout() As String

        Dim s As String
        s = gcAppName & " (" & gcAppVersion & "): " & vbCrLf
        s = s & "  20220520+ 支持可选功能项值：【读取器件UID】与【器件UID重复终止量产】。" & vbCrLf

        s = s & "  20210805: 支持更多厂商读取芯片ID与Status Register，优化芯片标志新坏块，写入指定标记值。" & vbCrLf
        If gcAppName = "SpiNAND_ECC_S64" Then
            s = s & "  20210720: Initial release。" & vbCrLf
        Else
            s = s & "  20200526: 支持备用区域用户数据与内部ECC。" & vbCrLf
            If InStr(gcAppName, "EraseLast") > 0 Then
                s = s & "  20190820: 支持可选烧录选项功能[空块写操作]。" & vbCrLf
            End If
            s = s & "  20190615: Initial release。" & vbCrLf
        End If
        s = s & "  1）本算法为免费算法, 用户须在使用合法资料前提下烧录芯片。" & vbCrLf
        s = s & "  2）本算法为SpiNAND Flash通用算法, 适用简单跳过坏块管理的方案; 支持同步烧录最多8颗芯片。" & vbCrLf
        s = s & "  3）支持打开二进制格式文件、打开本软件保存的镜像文件等不同数据来源。" & vbCrLf
        s = s & "  4）无论什么方式打开待烧录文件, 务必检查文件名、校验码等确保数据正确导入, 务必核对算法设置值正确无误后再烧录操作。" & vbCrLf
        s = s & "  5）新增或更新算法, 务必测试烧录, 如有问题请即反馈, 根据反馈与需求再行优化与升级。" & vbCrLf
        s = s & "  6）每次批量生产烧录, 务必先行试产与验证(100PCS料件), 制定完善的编程器、自动化与生产环节的安全标准生产流程, 确保烧录成功。" & vbCrLf
        s = s & "  7）软件厂商对没有经过试产就批量生产所产生的损失与风险不承担责任。" & vbCrLf
        s = s & "  8）本算法及其拷贝均为本公司的产品, 其知识产权归本公司所有。" & vbCrLf
        s = s & "  9）您明确了解并且同意:您因为使用本算法所造成之任何损失和风险将由您独自承担, 在相关法律所允许最大范围内, 生产厂商及其经销商不承担任何瑕疵担保责任, 不论其为明示或默示者, 其中包括但不限于适合某特定用途以及不侵害他人权益之默示担保责任。" & vbCrLf
        s = s & "  10）生产厂商不能保证本算法的功能完全符合您的需要, 亦不能保证其没有错误或缺陷, 或者这种错误和缺陷能被及时纠正。生产厂商不保证本算法在任何情况下在任何计算机上均有效。" & vbCrLf
        s = s & "  11）本算法的软件升级是义务而非责任, 因软件升级或者延迟升级所造成的直接或间接损失, 生产厂商不承担任何责任。" & vbCrLf
        s = s & "  12）在相关法律所允许之最大范围内, 生产厂商或其经销商对于您因使用或不能使用本算法而遭受之特别、衍生性、直接或间接损害（包括但不限于营业利益之损失、营业中断、业务信息、文档、数据丢失或其他有限或无形损失）不负责任何损害赔偿责任。此项规定不因您事先告知生产厂商或其经销商该损害发生之可能性而有所不同。" & vbCrLf

        s = s & "  13）更多信息请参看《THE END USER'S PERMISSION AGREEMENT》。"
        ' Assigning to the function name sets the return value.
        GetAppAbout = s

    End Function

    ''' <summary>
    ''' Fills the About tab with texts chosen by Lang, then loads the about text. It always returns
    ''' True.
    ''' </summary>
    Private Function DisplayAppControl() As Boolean
#Disable Warning BC42025 ' "限定" 访问表达式缺少 "Me" 访问表达式的基表达式。
        TabPageAbout.Text = Lang("关于", "About")
        LabelAbout.Text = Lang("下文为算法信息、软件版权和责任声明, 使用本算法前请务必清楚阅读, 点击【确定】按钮即表示你已同意, 并可继续查看或设置算法选项。", "Please be sure to read this algorithm's information, the copyright and declaration of responsibility. If you Click ""Ok"" to indicate that you have agreed.")
        GroupBoxAbout.Text = Lang("算法信息、软件版权和责任声明", "Information, Copyright and declaration of responsibility ")
        txtAbout.Text = GetAppAbout()
#Enable Warning BC42025 ' "限定" 访问表达式缺少 "Me" 访问表达式的基表达式。

        Return True

    End Function

    ''' <summary>
    ''' Turns the box back on after any uncheck, so the check-ID step stays enabled whenever this
    ''' handler runs.
    ''' </summary>
    Private Sub CheckBoxCheckId_CheckedChanged(sender As Object, e As EventArgs)
        If Not CheckBoxCheckId.Checked Then
            CheckBoxCheckId.Checked = True
        End If

    End Sub


    Private Sub ComboBoxAdNo_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxAdNo.KeyPress
        ' Replaces each typed character with a null char, so the text cannot be edited from the
        ' keyboard and changes only by picking from the list.
        e.KeyChar = Nothing

    End Sub

    Private Sub ComboBoxBlankBlocks_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxBlankBlocks.KeyPress, ComboBoxEraseLastCount.KeyPress
        ' One handler serves both combo boxes, so both become pick-only in the same way.
        e.KeyChar = Nothing

    End Sub

    Private Sub CheckBoxBlank_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxBlank.CheckedChanged
        If Not mBusy Then
            mBusy = True
            Dim s As String

            ' Checking the box prompts, and the message names the radio action currently chosen
            ' for a non-blank chip. Declining unchecks the box. That fires this handler again, but
            ' mBusy is still set, so no second prompt opens.
            If CheckBoxBlank.Checked Then
                s = "勾选了【" & CheckBoxBlank.Text & "】，后续的自动机量产烧录操作将先查空芯片，如果芯片" & "【"
                If RadioButtonBlankStop.Checked Then
                    s = s & RadioButtonBlankStop.Text
                Else
                    s = s & RadioButtonBlankErase.Text
                End If
                s = s & "】。请慎重选择与核对确认。"
                Beep()
                If Not Msg(s, "【确定】勾选该项值吗？") Then
                    CheckBoxBlank.Checked = False
                End If
            Else
                s = "不勾选【" & CheckBoxBlank.Text & "】，后续的自动机量产烧录操作将可能重复烧录同一个器件!"
                s = s & "这个查空操作是自动机量产烧录新料(空片)的必选项，用于防呆叠料!请慎重选择与核对确认。"
                Beep()
                ' Unchecking also prompts. Declining re-checks the box; accepting sets False
                ' again, which is already the state, so nothing changes.
                If Not Msg(s, "【确定】不勾选该项值吗？") Then
                    CheckBoxBlank.Checked = True
                Else
                    CheckBoxBlank.Checked = False
                End If
            End If

            mBusy = False
        End If
        ' The dependent controls follow the final checked state, after any revert caused by the
        ' prompt, and also when a preset sets the box while mBusy holds.
        ComboBoxBlankBlocks.Enabled = CheckBoxBlank.Checked
        RadioButtonBlankStop.Enabled = CheckBoxBlank.Checked
        RadioButtonBlankErase.Enabled = CheckBoxBlank.Checked


    End Sub

    Private Sub CheckBoxErase_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxErase.CheckedChanged
        ' No mBusy guard here, so the erase sub-options follow the erase box even when a preset
        ' sets it.
        If CheckBoxErase.Checked Then
            CheckBoxEraseCheckBadBlock.Enabled = True
            CheckBoxEraseBlank.Enabled = True
        Else
            CheckBoxEraseCheckBadBlock.Enabled = False
            CheckBoxEraseBlank.Enabled = False
        End If

    End Sub

    Private Sub ComboBoxAdNo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxAdNo.SelectedIndexChanged
        ' In any "Read" show type, index 0 may not be chosen and is moved to 1. The reselect fires
        ' this handler again, but the index is then 1, so it stops there.
        If InStr(mShowType, "Read") > 0 Then
            If ComboBoxAdNo.SelectedIndex = 0 Then ComboBoxAdNo.SelectedIndex = 1
        End If

    End Sub

    Private Sub ComboBoxSkipBadBlockMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSkipBadBlockMode.SelectedIndexChanged
        If Not mBusy Then
            mBusy = True
            ' In "Read" show types, Hardcopy mode turns off both the bad-block check and
            ' program-verify, and any other mode turns both on. Outside "Read" only program-verify
            ' follows the mode. mBusy stops the bad-block checkbox handler from prompting while it
            ' is set from here.
            If InStr(mShowType, "Read") > 0 Then
                If ComboBoxSkipBadBlockMode.SelectedIndex = gBadBlockMode.Hardcopy Then
                    CheckBoxCheckBadBlock.Checked = False
                    CheckBoxProgramVerify.Checked = False
                Else
                    CheckBoxCheckBadBlock.Checked = True
                    CheckBoxProgramVerify.Checked = True
                End If
                ' The by-one option is enabled only while the bad-block check itself is on.
                CheckBoxCheckBadBlockByOne.Enabled = CheckBoxCheckBadBlock.Checked
            Else
                If ComboBoxSkipBadBlockMode.SelectedIndex = gBadBlockMode.Hardcopy Then
                    CheckBoxProgramVerify.Checked = False
                Else
                    CheckBoxProgramVerify.Checked = True
                End If
            End If
            mBusy = False
        End If

    End Sub

    Private Sub ComboBoxIntEccMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxIntEccMode.SelectedIndexChanged

    End Sub

    Private Sub GroupBoxFlow_Enter(sender As Object, e As EventArgs) Handles GroupBoxFlow.Enter

    End Sub

    Private Sub ComboBoxProNo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxProNo.SelectedIndexChanged

    End Sub

    Private Sub ButtonNewProgramSetting_Click(sender As Object, e As EventArgs) Handles ButtonNewProgramSetting.Click
        If Not mBusy Then
            mBusy = True
            Dim s As String
            ' Preset for new, blank chips: blank check with stop on non-blank, no erase, then
            ' program and verify.
            s = "选择【" & ButtonNewProgramSetting.Text & "】，后续的烧录将按照全新芯片烧录设置进行：选择了〖查空>非空后停止〗操作。" & vbCrLf
            s = s & "    注意：如果需要烧录已有数据芯片(旧料)，请选择【" & ButtonReProgramSetting.Text & "】！"
            Beep()
            ' If the user declines, nothing changes. On accept the message goes to ReportAlarm
            ' before the boxes are set.
            If Msg(s, "是否继续？") Then
                ReportAlarm(s)
                ' mBusy is held, so the guarded handlers of these boxes skip their prompts. The
                ' blank checkbox handler still updates its dependent controls, and the unguarded
                ' erase handler disables its sub-options at once.
                CheckBoxCheckId.Checked = True
                CheckBoxCheckBadBlock.Checked = True
                CheckBoxBlank.Checked = True
                RadioButtonBlankStop.Checked = True '所有空片都要检查
                CheckBoxErase.Checked = False
                CheckBoxProgram.Checked = True
                If Not CheckBoxVerify.Checked Then CheckBoxVerify.Checked = True
                ' Switches to the auto tab so the user sees the preset result.
                TabControlAlgo.SelectTab(TabPageAuto)

            End If
            mBusy = False
        End If


    End Sub

    Private Sub ButtonQcVerifySetting_Click(sender As Object, e As EventArgs) Handles ButtonQcVerifySetting.Click
        If Not mBusy Then
            mBusy = True
            Dim s As String
            ' Preset for checking already-programmed chips: only ID, bad-block check and verify
            ' stay on.
            s = "选择【" & ButtonQcVerifySetting.Text & "】，后续烧录将按照已烧录芯片的校验设置进行：选择了〖整片校验〗操作。"
            Beep()
            If Msg(s, "是否继续？") Then
                ReportAlarm(s)
                CheckBoxCheckId.Checked = True
                CheckBoxCheckBadBlock.Checked = True
                CheckBoxBlank.Checked = False
                CheckBoxErase.Checked = False
                CheckBoxProgram.Checked = False
                CheckBoxVerify.Checked = True
                TabControlAlgo.SelectTab(TabPageAuto)

            End If
            mBusy = False
        End If

    End Sub

    Private Sub ButtonReProgramSetting_Click(sender As Object, e As EventArgs) Handles ButtonReProgramSetting.Click
        If Not mBusy Then
            mBusy = True
            Dim s As String
            ' Preset for chips that already hold data: erase, program and verify, with the blank
            ' check off.
            s = "选择【" & ButtonReProgramSetting.Text & "】，后续的烧录将按照已有数据芯片(旧料)烧录设置进行：选择了〖擦除〗操作。"
            Beep()
            If Msg(s, "是否继续？") Then
                ReportAlarm(s)
                ' Chips that already hold data are erased instead of blank-checked.
                CheckBoxCheckId.Checked = True
                CheckBoxCheckBadBlock.Checked = True
                CheckBoxBlank.Checked = False
                CheckBoxErase.Checked = True
                CheckBoxProgram.Checked = True
                CheckBoxVerify.Checked = True
                TabControlAlgo.SelectTab(TabPageAuto)

            End If
            mBusy = False
        End If

    End Sub

    Private Sub ButtonSwBitBySetting_Click(sender As Object, e As EventArgs) Handles ButtonSwBitBySetting.Click
        If Not mBusy Then
            mBusy = True
            Dim s As String
            ' The message uses the current byte value; only the bit value is changed below.
            s = "选择【" & ButtonSwBitBySetting.Text & "】，" & LabelSw.Text & " = 0/" & ComboSwByte.Text & "，后续的操作将不允许比特反转，并启用芯片内部ECC功能。"
            Beep()
            If Msg(s, "是否继续？") Then
                ReportAlarm(s)
                ' With no bit flips allowed the chip's own ECC is used, as ReadAppIni does for 0 bit.
                ComboSwBit.Text = "0"
                CheckBoxIntEccEnable.Checked = True
            End If
            mBusy = False
        End If

    End Sub

    ''' <summary>
    ''' Each time the dialog opens: the ini is read afresh, the about page and the view filled.
    ''' </summary>
    Private Sub FormSetting_Load(sender As Object, e As EventArgs) Handles Me.Load
        mOk = False
        ' mBusy is raised so that control changes made by DisplayAppIni fire no prompts. This
        ' method does not lower it again.
        mBusy = True
        ' The False argument reads the stored ini; ButtonDefault_Click passes True to get the
        ' built-in defaults instead.
        ReadAppIni(False, mAppIni, mDev, mOpt, mAppIniFileName)
        DisplayAppControl()
        DisplayAppIni()
    End Sub

    ''' <summary>
    ''' The 烧录设置 group is open only to the master; each showing is granted by its caller.
    ''' </summary>
    Private Sub FormSetting_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' mMaster is read on each Show, so the caller must set it before every showing.
        GroupBoxSetting.Enabled = mMaster
    End Sub

    Private Sub FormSetting_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Clearing the flag on close means the next showing has the settings group disabled unless
        ' the caller grants it again.
        mMaster = False
    End Sub

    ''' <summary>
    ''' CheckAppIni reads the stored settings, so it runs before SaveAppIni; ReportSetting reads
    ''' the saved ones, so it runs after.
    ''' </summary>
    Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click
        ' If the check fails, the dialog stays open, nothing is saved, and mOk keeps the False set
        ' in Load.
        If Not CheckAppIni() Then Exit Sub
        SaveAppIni()
        WriteAppIni(mAppIni, mAppIniFileName)
        ReportSetting()
        ' mOk becomes True only after a successful save; Cancel and every other way of closing
        ' leave it False.
        mOk = True
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        mOk = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the built-in defaults; they are saved only by OK.
    ''' </summary>
    Private Sub ButtonDefault_Click(sender As Object, e As EventArgs) Handles ButtonDefault.Click
        ' mBusy is raised as in Load, so filling the defaults fires no prompts. Nothing is written
        ' until OK.
        mBusy = True
        ReadAppIni(True, mAppIni, mDev, mOpt, mAppIniFileName)
        DisplayAppIni()
    End Sub

    Private Sub CheckBoxEraseCheckBadBlock_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxEraseCheckBadBlock.CheckedChanged
        ' Under mBusy this handler does nothing, so code that sets the box while mBusy is held
        ' leaves the by-one option's enabled state as it was.
        If Not mBusy Then
            mBusy = True
            CheckBoxEraseCheckBadBlockByOne.Enabled = CheckBoxEraseCheckBadBlock.Checked
            mBusy = False
        End If

    End Sub

    Private Sub CheckBoxCheckBadBlock_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCheckBadBlock.CheckedChanged
        Dim s As String

        If Not mBusy Then
            mBusy = True
            ' The prompt appears only when the box is unchecked while erase or program is on;
            ' unchecking it on a verify-only setup passes silently.
            If Not CheckBoxCheckBadBlock.Checked And (CheckBoxErase.Checked Or CheckBoxProgram.Checked) Then
                s = "不勾选【" & CheckBoxCheckBadBlock.Text & "】，后续的擦除/编程操作将可能把芯片的坏块标志擦掉，请慎重选择与确认。"
                Beep()
                If Not Msg(s, "确定不勾选该项吗？") Then
                    CheckBoxCheckBadBlock.Checked = True
                End If
            End If
            ' The by-one option follows the final state, after any revert.
            CheckBoxCheckBadBlockByOne.Enabled = CheckBoxCheckBadBlock.Checked
            mBusy = False
        End If

    End Sub

    Private Sub CheckBoxCheckId_CheckedChanged_1(sender As Object, e As EventArgs) Handles CheckBoxCheckId.CheckedChanged
        Dim s As String

        If Not mBusy Then
            mBusy = True
            ' Only unchecking prompts; declining puts the check back.
            If Not CheckBoxCheckId.Checked Then
                s = "不勾选【" & CheckBoxCheckId.Text & "】，将不能识别该选型芯片，请慎重选择与确认。"
                Beep()
                If Not Msg(s, "确定不勾选该项吗？") Then
                    CheckBoxCheckId.Checked = True
                End If

            End If
            ' Enable chain: UID needs the ID check, and stop-on-UID needs both the ID check and
            ' UID.
            CheckBoxCheckUid.Enabled = CheckBoxCheckId.Checked
            CheckBoxStopByCId.Enabled = CheckBoxCheckId.Checked And CheckBoxCheckUid.Checked
            mBusy = False
        End If

    End Sub

    Private Sub CheckBoxIntEccEnable_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxIntEccEnable.CheckedChanged
        Dim s As String

        If Not mBusy Then
            mBusy = True
            ' Prompts in only two cases: unchecking on a device whose spare size is 0, or checking
            ' on a device whose spare size is nonzero. For example, unchecking on a device with a
            ' spare area passes with no prompt.
            If Not CheckBoxIntEccEnable.Checked And mDev.SizeNandSpare(0) = 0 Then
                s = "不勾选【" & CheckBoxIntEccEnable.Text & "】，后续的编程操作将不启用芯片内部ECC功能，请慎重选择与确认。"
                Beep()
                If Not Msg(s, "确定不勾选该项吗？") Then
                    CheckBoxIntEccEnable.Checked = True
                End If

            ElseIf CheckBoxIntEccEnable.Checked And mDev.SizeNandSpare(0) > 0 Then
                s = "勾选了【" & CheckBoxIntEccEnable.Text & "】，后续的编程操作将启用芯片内部ECC功能，"
                s = s & "校验操作将忽略 Internal ECC Code，这可能与所选器件/文件数据包含OOB有冲突，请慎重选择与确认。"
                Beep()
                If Not Msg(s, "确定勾选该项吗？") Then
                    CheckBoxIntEccEnable.Checked = False
                End If

            End If

            mBusy = False
        End If
    End Sub

    Private Sub ComboSwByte_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboSwByte.SelectedIndexChanged
        Dim s As String
        Dim bitBlock As Integer
        Dim byteBlock As Integer
        Dim page As Integer

        If Not mBusy Then
            mBusy = True
            ' GetInitSwbit gives the recommended bit and byte values. When it returns False, any
            ' value is accepted without a prompt.
            If GetInitSwbit(mDev, bitBlock, byteBlock, page) Then '获得原厂或推荐值
                '读回的BitBlock、ByteBlock与Page
                If CInt(ComboSwByte.Text) <> byteBlock Then
                    s = "选择【" & LabelSw.Text & " = " & ComboSwBit.Text & "/" & ComboSwByte.Text & "】，"
                    s = s & "与芯片规格书默认值可能不匹配，请慎重选择与确认。"
                    Beep()
                    If Not Msg(s, "确定选择该项值吗？") Then
                        ComboSwByte.Text = byteBlock.ToString
                    End If
                End If
            End If

            mBusy = False
        End If

    End Sub

    Private Sub ComboSwBit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboSwBit.SelectedIndexChanged
        Dim s As String
        Dim bitBlock As Integer
        Dim byteBlock As Integer
        Dim page As Integer

        If Not mBusy Then
            mBusy = True
            ' Same flow as the byte handler, compared against the recommended bit value.
            If GetInitSwbit(mDev, bitBlock, byteBlock, page) Then '获得原厂或推荐值
                '读回的BitBlock、ByteBlock与Page
                If CInt(ComboSwBit.Text) <> bitBlock Then
                    s = "选择【" & LabelSw.Text & " = " & ComboSwBit.Text & "/" & ComboSwByte.Text & "】，"
                    s = s & "与芯片规格书默认值可能不匹配，请慎重选择与确认。"
                    Beep()
                    If Not Msg(s, "确定选择该项值吗？") Then
                        ComboSwBit.Text = bitBlock.ToString
                    End If
                End If
            End If

            mBusy = False
        End If

    End Sub

    Private Sub ComboBadBlockMaxCound_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBadBlockMaxCound.SelectedIndexChanged

    End Sub

    Private Sub CheckBoxCheckUid_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCheckUid.CheckedChanged
        Dim s As String
        Dim i As Integer

        If Not mBusy Then
            mBusy = True

            ' Algorithms whose name contains "NAND_UID" always keep UID reading on. Unchecking
            ' shows an OK-only message and re-checks the box, with no beep.
            If InStr(gcAppName, "NAND_UID") > 0 Then
                '特殊算法调用比较多，这里写就可以了
                If Not CheckBoxCheckUid.Checked Then
                    s = "不勾选【" & CheckBoxCheckUid.Text & "】，后续的检查器件操作不读取器件UID！该算法固定选择【" & CheckBoxCheckUid.Text & "】，【确定】后继续勾选该项值。"
                    MsgOk(s, "")
                    CheckBoxCheckUid.Checked = True
                End If
            Else
                If CheckBoxCheckUid.Checked Then
                    s = "勾选了【" & CheckBoxCheckUid.Text & "】，后续的检查器件操作将读取器件UID；如果确定所选器件有UID，可选此项值。请慎重选择与核对确认。"
                    ' The support note is added only when IsUidSuport reports UID support for the
                    ' selected device; the value returned through i is not used here.
                    If IsUidSuport(mDev.Device, "", i) Then
                        s = s & "检测到当前选型支持读取器件UID" & " (Unique ID in OTP Region)"
                    End If
                    If Not Msg(s, "【确定】勾选该项值吗？") Then
                        CheckBoxCheckUid.Checked = False
                    End If
                Else
                    s = "不勾选【" & CheckBoxCheckUid.Text & "】，后续的检查器件操作不读取器件UID，量产烧录操作不能判断器件UID是否重复！请慎重选择与核对确认。"
                    If IsUidSuport(mDev.Device, "", i) Then
                        s = s & "检测到当前选型支持读取器件UID" & " (Unique ID in OTP Region)"
                    End If
                    If Not Msg(s, "【确定】不勾选该项值吗？") Then
                        CheckBoxCheckUid.Checked = True
                    End If
                End If

            End If


            ' The stop option stays tied to both the ID and UID boxes. Checking UID also checks
            ' stop-on-UID, and mBusy keeps that change from opening its own prompt.
            CheckBoxStopByCId.Enabled = CheckBoxCheckId.Checked And CheckBoxCheckUid.Checked
            If CheckBoxCheckUid.Checked Then CheckBoxStopByCId.Checked = True

            mBusy = False
        End If
    End Sub

    Private Sub CheckBoxStopByCId_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxStopByCId.CheckedChanged
        Dim s As String

        If Not mBusy Then
            mBusy = True

            ' Both directions prompt, and declining restores the previous state. Under mBusy the
            ' guard skips the prompt, which happens when the UID handler checks this box.
            If CheckBoxStopByCId.Checked Then
                s = "勾选了【" & CheckBoxStopByCId.Text & "】，后续的量产烧录操作将读取器件UID，烧录成功后将比较上一个器件UID，如果相同就终止量产。请慎重选择与核对确认。"
                Beep()
                If Not Msg(s, "【确定】勾选该项值吗？") Then
                    CheckBoxStopByCId.Checked = False
                End If
            Else
                s = "不勾选【" & CheckBoxStopByCId.Text & "】，后续的量产烧录操作将读取器件UID，但烧录成功后不比较上一个器件UID，即使相同也不终止量产！请慎重选择与核对确认。"
                Beep()
                If Not Msg(s, "【确定】不勾选该项值吗？") Then
                    CheckBoxStopByCId.Checked = True
                End If
            End If

            mBusy = False

        End If

    End Sub

    Public Delegate Sub ReportAppEventHandler(ByVal rep As String)
End Class
