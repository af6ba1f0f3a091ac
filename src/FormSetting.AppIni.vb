' Moves the programming options between the shared mAppIni settings and this form's controls, in
' two modes picked by substrings of mShowType. A MassProgram, AutoProgram or Setting show type
' uses the plain fields; any other show type uses the fields ending in Once. DisplayAppIni clamps
' stored values to ranges taken from the device geometry in mDev and then sets each control.
' SaveAppIni reads the controls back using the same mode test and the same index mappings, so the
' two must change together. CheckAppIni checks the control state before saving, and the key-press
' handlers limit what can be typed into the combo boxes.
Imports System.Threading
Imports System.IO.Ports
Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the list of a box and shows the value, listed or not.
    ''' </summary>
    Private Sub SetComboBoxItems(ByVal combo As ComboBox, ByVal items() As String, ByVal value As String)
        ' The old list is cleared first, so repeated calls replace the items instead of adding to
        ' them.
        combo.Items.Clear()
        combo.Items.AddRange(items)
        ' Text is set after the items are added, so a stored value that is not in the list is
        ' still shown.
        combo.Text = value
    End Sub
    Private Sub DisplayAppIni()
        ' This mode test must match the one in SaveAppIni, or values shown from one set of fields
        ' would be saved into the other.
        If InStr(mShowType, "MassProgram") > 0 Or InStr(mShowType, "AutoProgram") > 0 Or InStr(mShowType, "Setting") > 0 Then
            '*********************************************************************************************************************
            LabelMass.Text = "该页用于烧录和量产, 请根据操作要求选择相应的操作流程与选项参数。(" & gcAppVersion & ")"
            CheckBoxCheckBadBlock.Text = "检测坏块(新料须勾选)"
            ' Out-of-range stored indexes fall back to 0 before they are used as SelectedIndex. An
            ' index outside the list would throw. A stored ProNo of 20 therefore shows the first
            ' entry.
            If mAppIni.ProNo < 0 Or mAppIni.ProNo > 16 Then mAppIni.ProNo = 0
            If mAppIni.AdNo < 0 Or mAppIni.AdNo > 4 Then mAppIni.AdNo = 0
            ComboBoxProNo.SelectedIndex = mAppIni.ProNo
            ComboBoxAdNo.SelectedIndex = mAppIni.AdNo
            CheckBoxCheckId.Checked = mAppIni.CheckId
            CheckBoxCheckBadBlock.Checked = mAppIni.CheckBadBlock
            CheckBoxCheckBadBlockByOne.Checked = mAppIni.CheckBadBlockByOne
            ' The per-block bad-block option only applies when bad-block checking is on, so its
            ' enabled state follows that box.
            CheckBoxCheckBadBlockByOne.Enabled = CheckBoxCheckBadBlock.Checked
            CheckBoxBlank.Checked = mAppIni.Blank
            ' Maps the stored block count to a list index: 0 gives 0, 1 gives 1, and any other
            ' value gives 2. SaveAppIni maps index 2 back to 8, so 8 round-trips to 8.
            If mAppIni.BlankBlocks = 0 Then
                ComboBoxBlankBlocks.SelectedIndex = 0
            ElseIf mAppIni.BlankBlocks = 1 Then
                ComboBoxBlankBlocks.SelectedIndex = 1
            Else
                ComboBoxBlankBlocks.SelectedIndex = 2
            End If
            ' The block-count combo ends up disabled in both branches. Only the stop/erase radio
            ' buttons follow the blank-check box.
            If CheckBoxBlank.Checked Then
                ComboBoxBlankBlocks.Enabled = False
                RadioButtonBlankStop.Enabled = True
                RadioButtonBlankErase.Enabled = True
            Else
                ComboBoxBlankBlocks.Enabled = False
                RadioButtonBlankStop.Enabled = False
                RadioButtonBlankErase.Enabled = False
            End If
            If mAppIni.BlankErase Then RadioButtonBlankErase.Checked = True Else RadioButtonBlankStop.Checked = True
            CheckBoxErase.Checked = mAppIni.EraseAll
            CheckBoxEraseCheckBadBlock.Checked = mAppIni.EraseCheckBadBlock
            CheckBoxEraseCheckBadBlockByOne.Checked = mAppIni.EraseCheckBadBlockByOne
            CheckBoxEraseCheckBadBlockByOne.Enabled = CheckBoxEraseCheckBadBlock.Checked
            CheckBoxEraseBlank.Checked = mAppIni.EraseBlank
            ' The erase sub-options can only be changed while full erase is selected.
            If CheckBoxErase.Checked Then
                CheckBoxEraseCheckBadBlock.Enabled = True
                CheckBoxEraseBlank.Enabled = True
            Else
                CheckBoxEraseCheckBadBlock.Enabled = False
                CheckBoxEraseBlank.Enabled = False
            End If
            CheckBoxProgram.Checked = mAppIni.Program
            CheckBoxVerify.Checked = mAppIni.Verify
            ' The erase-last options are only loaded when the application name contains
            ' "eraselast". Otherwise they are forced off with count index 0, which matches the
            ' panels hidden further down.
            If InStr(LCase(gcAppName), "eraselast") > 0 Then
                CheckBoxEraseLast.Checked = mAppIni.EraseLast
                ComboBoxEraseLastCount.SelectedIndex = mAppIni.EraseLastCount
            Else
                CheckBoxEraseLast.Checked = False
                ComboBoxEraseLastCount.SelectedIndex = 0
            End If
            ComboBoxSkipBadBlockMode.SelectedIndex = mAppIni.SkipBadBlockMode
            '*********************************************************************************************************************
            CheckBoxProgram.Text = "编程"
            CheckBoxProgramVerify.Text = "逐块校验"
            ' In Hardcopy bad-block mode, per-block verify is shown unchecked. In every other mode
            ' it is shown checked, whatever was stored.
            If mAppIni.SkipBadBlockMode = gBadBlockMode.Hardcopy Then CheckBoxProgramVerify.Checked = False Else CheckBoxProgramVerify.Checked = True
            ' When an image is loaded and VerifyA is set, the verify box is ticked even though the
            ' stored Verify is off.
            If mOpt.ImageName <> "" And mAppIni.Verify = False And mAppIni.VerifyA Then CheckBoxVerify.Checked = True
            CheckBoxCheckId.Checked = mAppIni.CheckId
        Else  '单步操作时的显示
            ' Single-step path: every value here comes from the Once fields, and the blank, erase
            ' and program boxes are forced on.
            CheckBoxCheckId.Checked = mAppIni.CheckIdOnce
            '*********************************************************************************************************************
            LabelMass.Text = "该页的参数改动, 不影响烧录和量产。"
            CheckBoxCheckBadBlock.Text = "检测坏块"
            If mAppIni.ProNoOnce < 0 Or mAppIni.ProNoOnce > 16 Then mAppIni.ProNoOnce = 0
            ' On an out-of-range value, Read operations default the adapter index to 1 and other
            ' operations default it to 0. SaveAppIni also turns a 0 back into 1 for Read.
            If mAppIni.AdNoOnce < 0 Or mAppIni.AdNoOnce > 4 Then If InStr(mShowType, "Read") > 0 Then mAppIni.AdNoOnce = 1 Else mAppIni.AdNoOnce = 0
            ComboBoxProNo.SelectedIndex = mAppIni.ProNoOnce
            ComboBoxAdNo.SelectedIndex = mAppIni.AdNoOnce
            CheckBoxBlank.Checked = True
            RadioButtonBlankStop.Checked = True
            CheckBoxErase.Checked = True
            CheckBoxProgram.Checked = True
            If InStr(mShowType, "CheckId") > 0 Then CheckBoxCheckId.Text = "检查器件 ID" Else CheckBoxCheckId.Text = "检查器件 (ID不符终止操作)"
            CheckBoxCheckId.Checked = mAppIni.CheckIdOnce
            CheckBoxCheckBadBlock.Checked = mAppIni.CheckBadBlockOnce
            CheckBoxCheckBadBlockByOne.Checked = mAppIni.CheckBadBlockOnceByOne
            CheckBoxCheckBadBlockByOne.Enabled = CheckBoxCheckBadBlock.Checked
            ' For Read, the program box becomes the read step and the per-block verify box becomes
            ' the skip-bad-blocks option. For other operations they keep the program and verify
            ' meanings.
            If InStr(mShowType, "Read") > 0 Then
                CheckBoxProgram.Text = "读取"
                CheckBoxProgramVerify.Text = "跳过坏块"
                CheckBoxProgram.Checked = True
                ' Hardcopy mode turns bad-block checking and the second option off. Otherwise both
                ' come from the stored Once values.
                If mAppIni.SkipBadBlockMode = gBadBlockMode.Hardcopy Then
                    CheckBoxCheckBadBlock.Checked = False
                    CheckBoxCheckBadBlockByOne.Enabled = False
                    CheckBoxProgramVerify.Checked = False
                Else
                    CheckBoxCheckBadBlock.Checked = mAppIni.CheckBadBlockOnce
                    CheckBoxCheckBadBlockByOne.Enabled = CheckBoxCheckBadBlock.Checked
                    CheckBoxProgramVerify.Checked = mAppIni.ProgramVerifyOnce
                End If
            Else
                CheckBoxProgram.Text = "编程"
                CheckBoxProgramVerify.Text = "逐块校验"
                If mAppIni.SkipBadBlockMode = gBadBlockMode.Hardcopy Then
                    CheckBoxCheckBadBlock.Checked = False
                    CheckBoxCheckBadBlockByOne.Enabled = False
                    CheckBoxProgramVerify.Checked = False
                Else
                    CheckBoxCheckBadBlock.Checked = mAppIni.CheckBadBlockOnce
                    CheckBoxCheckBadBlockByOne.Enabled = CheckBoxCheckBadBlock.Checked
                    CheckBoxProgramVerify.Checked = True
                End If
            End If
            If mAppIni.BlankBlocksOnce = 0 Then
                ComboBoxBlankBlocks.SelectedIndex = 0
            ElseIf mAppIni.BlankBlocksOnce = 1 Then
                ComboBoxBlankBlocks.SelectedIndex = 1
            Else
                ComboBoxBlankBlocks.SelectedIndex = 2
            End If
            If mAppIni.BlankBlocksOnce = 0 Then
                ComboBoxBlankBlocks.SelectedIndex = 0
            ElseIf mAppIni.BlankBlocksOnce = 1 Then
                ComboBoxBlankBlocks.SelectedIndex = 1
            Else
                ComboBoxBlankBlocks.SelectedIndex = 2
            End If
            ' In single-step mode the blank-check options are always shown as stop-on-blank and
            ' cannot be changed.
            ComboBoxBlankBlocks.Enabled = False
            RadioButtonBlankStop.Enabled = False
            RadioButtonBlankErase.Enabled = False
            RadioButtonBlankStop.Checked = True
            CheckBoxEraseCheckBadBlock.Checked = mAppIni.EraseCheckBadBlockOnce
            CheckBoxEraseCheckBadBlockByOne.Checked = mAppIni.EraseCheckBadBlockOnceByOne
            CheckBoxEraseCheckBadBlockByOne.Enabled = CheckBoxEraseCheckBadBlock.Checked
            CheckBoxEraseBlank.Checked = mAppIni.EraseBlankOnce
            CheckBoxEraseCheckBadBlock.Enabled = True
            CheckBoxEraseBlank.Enabled = True
            CheckBoxVerify.Checked = mAppIni.VerifyOnce
            ' The skip-bad-block mode has no Once field, so both modes show and save the same
            ' value.
            ComboBoxSkipBadBlockMode.SelectedIndex = mAppIni.SkipBadBlockMode
            If InStr(LCase(gcAppName), "eraselast") > 0 Then
                CheckBoxEraseLast.Checked = mAppIni.EraseLastOnce
                ComboBoxEraseLastCount.SelectedIndex = mAppIni.EraseLastCountOnce
            Else
                CheckBoxEraseLast.Checked = False
                ComboBoxEraseLastCount.SelectedIndex = 0
            End If
        End If
        '*********************************************************************************************************************
        CheckBoxCheckUid.Checked = mAppIni.CheckUid
        CheckBoxStopByCId.Checked = mAppIni.StopByCid
        CheckBoxStopByGoodBlocks.Checked = mAppIni.StopByGoodBlocks
        CheckBoxStopByBadBlockCount.Checked = mAppIni.StopByBadBlockCount
        CheckBoxStopBySwapBits.Checked = mAppIni.StopBySwapBits
        CheckBoxAccessUserBlocks.Checked = mAppIni.AccessUserBlocks
        CheckBoxWriteBlankBlock.Checked = mAppIni.WriteBlankBlock
        CheckBoxWriteBlankPage.Checked = mAppIni.WriteBlankPage
        Dim ITemList() As String
        '*********************************************************************************************************************
        ITemList = New String() {"0", "8", "64", "128", "256", "512"}
        ' These lists only offer common choices. The stored value is shown even if it is not one
        ' of them, and digits can be typed in.
        SetComboBoxItems(ComboUserBlockStart, ITemList, mAppIni.UserBlockStart.ToString)
        ITemList = New String() {"0", "7", "63", "127", "255", "511", "1023"}
        SetComboBoxItems(ComboUserBlockEnd, ITemList, mAppIni.UserBlockEnd.ToString)
        ITemList = New String() {"0"}
        SetComboBoxItems(ComboGoodBlockStart, ITemList, mAppIni.GoodBlockStart(0).ToString)
        ITemList = New String() {"0", "1", "6", "9", "255"}
        SetComboBoxItems(ComboGoodBlockEnd, ITemList, mAppIni.GoodBlockEnd(0).ToString)
        ITemList = New String() {"517", "1024", "2048", "4096", "8192", "16384"}
        SetComboBoxItems(ComboBadBlockMarkAddr, ITemList, mAppIni.BadBlockMarkAddr.ToString)
        ' A bad-block limit below 0, or not below the device's total block count, resets to 20.
        ' For example, with 1024 blocks, a stored 1024 becomes 20.
        If mAppIni.BadBlockMaxCound < 0 Or mAppIni.BadBlockMaxCound >= CInt(mDev.SizeNandBlockSum(0)) Then mAppIni.BadBlockMaxCound = 20
        ITemList = New String() {"0", "10", "20", "30", "41", "82"}
        SetComboBoxItems(ComboBadBlockMaxCound, ITemList, mAppIni.BadBlockMaxCound.ToString)
        '*********************************************************************************************************************
        ITemList = New String() {"0", "1", "2", "3", "4", "8"}
        SetComboBoxItems(ComboSwBit, ITemList, mAppIni.SwBit.ToString)
        ITemList = New String() {"512", "528", "540", "544", "1024", "2048", "2112"}
        SetComboBoxItems(ComboSwByte, ITemList, mAppIni.SwByte.ToString)
        '*********************************************************************************************************************
        If mAppIni.UserBlockStart < 0 Or mAppIni.UserBlockStart >= CInt(mDev.SizeNandBlockSum(0)) Then mAppIni.UserBlockStart = 0
        If mAppIni.UserBlockEnd < 0 Or mAppIni.UserBlockEnd >= CInt(mDev.SizeNandBlockSum(0)) Then mAppIni.UserBlockEnd = mDev.SizeNandBlockSum(0) - 1
        ComboUserBlockStart.Text = mAppIni.UserBlockStart.ToString
        ComboUserBlockEnd.Text = mAppIni.UserBlockEnd.ToString
        '*********************************************************************************************************************
        If mAppIni.GoodBlockStart(0) < 0 Or mAppIni.GoodBlockStart(0) >= CInt(mDev.SizeNandBlockSum(0)) Then mAppIni.GoodBlockStart(0) = 0
        ' An invalid good-block end resets to 0, not to the last block.
        If mAppIni.GoodBlockEnd(0) < 0 Or mAppIni.GoodBlockEnd(0) >= CInt(mDev.SizeNandBlockSum(0)) Then mAppIni.GoodBlockEnd(0) = 0
        ComboGoodBlockStart.Text = mAppIni.GoodBlockStart(0).ToString
        ComboGoodBlockEnd.Text = mAppIni.GoodBlockEnd(0).ToString
        '*********************************************************************************************************************
        If mAppIni.BadBlockMarkAddr <> -1 And (mAppIni.BadBlockMarkAddr < 512 Or mAppIni.BadBlockMarkAddr >= CInt(mDev.SizeNandPage(0))) Then mAppIni.BadBlockMarkAddr = mDev.SizeNandMain(0)
        If mAppIni.BadBlockMarkAddr = -1 Then ComboBadBlockMarkAddr.Text = "Each byte" Else ComboBadBlockMarkAddr.Text = mAppIni.BadBlockMarkAddr.ToString
        ' Valid mark values are -1 (shown as "Non-FF") up to 255. Anything else becomes 0. The
        ' value is shown through Hex00, and SaveAppIni parses it back as hex.
        If mAppIni.BadBlockMarkValue < -1 Or mAppIni.BadBlockMarkValue >= &H100 Then mAppIni.BadBlockMarkValue = 0
        If mAppIni.BadBlockMarkValue = -1 Then ComboBadBlockMarkValue.Text = "Non-FF" Else ComboBadBlockMarkValue.Text = Hex00(mAppIni.BadBlockMarkValue)
        ComboBadBlockMaxCound.Text = mAppIni.BadBlockMaxCound.ToString
        CheckBoxBadBlockMaxByPart.Checked = mAppIni.BadBlockMaxByPart
        ' Per-part bad-block limits can only be enabled when the first file name ends in ".SMT",
        ' compared case-insensitively. With no file list the box is disabled, and a disabled box
        ' is forced unchecked.
        If mOpt.FileName IsNot Nothing Then
            If UCase(Microsoft.VisualBasic.Right(mOpt.FileName(0), 4)) = ".SMT" Then
                CheckBoxBadBlockMaxByPart.Enabled = True
            Else
                CheckBoxBadBlockMaxByPart.Enabled = False
            End If
        Else
            CheckBoxBadBlockMaxByPart.Enabled = False
        End If
        If CheckBoxBadBlockMaxByPart.Enabled = False Then CheckBoxBadBlockMaxByPart.Checked = False
        '*********************************************************************************************************************
        ComboSwBit.Text = mAppIni.SwBit.ToString
        ComboSwByte.Text = mAppIni.SwByte.ToString
        '*********************************************************************************************************************
        If mDev.BlockFormat <> "X" Then
            Dim s As String()
            Dim s1() As String
            s = Split(mDev.BlockFormat, "/")
            If s.Length >= 2 Then
                s1 = Split(s(1), "+")
                If s1.Length >= 2 Then
                    If CInt(s1(1)) = mAppIni.BadBlockMaxCound Then LabelBadBlockMaxCound.Text = "允许的坏块最大数目(Dec)^"
                    If s(0) = ComboSwBit.Text And s1(0) = ComboSwByte.Text Then LabelSw.Text = "比特反转容错率(bits / bytes)^"
                ElseIf s.Length >= 2 Then
                    If s(0) = ComboSwBit.Text And s(1) = ComboSwByte.Text Then LabelSw.Text = "比特反转容错率(bits / bytes)^"
                End If
            End If
        End If
        '*********************************************************************************************************************
        If InStr(UCase(gcAppName), "ECCB001") > 0 Then
            PanelIntEcc.Enabled = False
            CheckBoxIntEccEnable.Checked = False
            ComboBoxIntEccMode.SelectedIndex = 0
        Else
            PanelIntEcc.Enabled = True
            CheckBoxIntEccEnable.Checked = mAppIni.IntEccEnable
            ComboBoxIntEccMode.SelectedIndex = mAppIni.IntEccMode
        End If
        If InStr(LCase(gcAppName), "eraselast") > 0 Then
            PanelEraseLast.Visible = True
            CheckBoxEraseLast.Visible = True
            ComboBoxEraseLastCount.Visible = True
        Else
            PanelEraseLast.Visible = False
            CheckBoxEraseLast.Visible = False
            ComboBoxEraseLastCount.Visible = False
        End If
        ' The blank-write panel is always hidden here, so SaveAppIni leaves WriteBlankBlock and
        ' WriteBlankPage as loaded.
        PanelOptionBlankWrite.Visible = False
        '*********************************************************************************************************************
        CheckBoxCheckUid.Enabled = CheckBoxCheckId.Checked
        CheckBoxStopByCId.Enabled = CheckBoxCheckId.Checked And CheckBoxCheckUid.Checked
        '*********************************************************************************************************************
        mBusy = False
    End Sub
    ''' <summary>
    ''' Writes the controls back into mAppIni using the same mode test as DisplayAppIni, and sets
    ''' mProNo from the selected index.
    ''' </summary>
    Private Sub SaveAppIni()
        If InStr(mShowType, "MassProgram") > 0 Or InStr(mShowType, "AutoProgram") > 0 Or InStr(mShowType, "Setting") > 0 Then
            '*********************************************************************************************************************
            mAppIni.ProNo = ComboBoxProNo.SelectedIndex
            mAppIni.AdNo = ComboBoxAdNo.SelectedIndex
            mProNo = mAppIni.ProNo
            mAppIni.CheckId = CheckBoxCheckId.Checked
            mAppIni.CheckBadBlock = CheckBoxCheckBadBlock.Checked
            mAppIni.CheckBadBlockByOne = CheckBoxCheckBadBlockByOne.Checked
            mAppIni.Blank = CheckBoxBlank.Checked
            ' The inverse of the load mapping: index 2 stores 8, index 1 stores 1, and index 0
            ' stores 0.
            If ComboBoxBlankBlocks.SelectedIndex = 0 Then
                mAppIni.BlankBlocks = 0
            ElseIf ComboBoxBlankBlocks.SelectedIndex = 1 Then
                mAppIni.BlankBlocks = 1
            Else
                mAppIni.BlankBlocks = 8
            End If
            If RadioButtonBlankErase.Checked Then mAppIni.BlankErase = True Else mAppIni.BlankErase = False
            mAppIni.EraseAll = CheckBoxErase.Checked
            mAppIni.EraseCheckBadBlock = CheckBoxEraseCheckBadBlock.Checked
            mAppIni.EraseCheckBadBlockByOne = CheckBoxEraseCheckBadBlockByOne.Checked
            mAppIni.EraseBlank = CheckBoxEraseBlank.Checked
            mAppIni.Program = CheckBoxProgram.Checked
            mAppIni.ProgramVerify = CheckBoxProgramVerify.Checked
            mAppIni.Verify = CheckBoxVerify.Checked
            mAppIni.EraseLast = CheckBoxEraseLast.Checked
            ' The count is only read back when the erase-last options are shown, that is, when the
            ' name contains "eraselast".
            If InStr(LCase(gcAppName), "eraselast") > 0 Then
                mAppIni.EraseLast = CheckBoxEraseLast.Checked
                mAppIni.EraseLastCount = ComboBoxEraseLastCount.SelectedIndex
            End If
            mAppIni.CheckId = CheckBoxCheckId.Checked
        Else   '单步操作时的显示
            mAppIni.CheckIdOnce = CheckBoxCheckId.Checked
            '*********************************************************************************************************************
            mAppIni.ProNoOnce = ComboBoxProNo.SelectedIndex
            mAppIni.AdNoOnce = ComboBoxAdNo.SelectedIndex
            ' Read operations never save adapter index 0. A 0 is stored as 1, which matches the
            ' Read default in DisplayAppIni.
            If InStr(mShowType, "Read") > 0 AndAlso mAppIni.AdNoOnce = 0 Then mAppIni.AdNoOnce = 1
            mProNo = mAppIni.ProNoOnce
            mAppIni.CheckIdOnce = CheckBoxCheckId.Checked
            mAppIni.CheckBadBlockOnce = CheckBoxCheckBadBlock.Checked
            mAppIni.CheckBadBlockOnceByOne = CheckBoxCheckBadBlockByOne.Checked
            mAppIni.BlankOnce = CheckBoxBlank.Checked
            If ComboBoxBlankBlocks.SelectedIndex = 0 Then
                mAppIni.BlankBlocksOnce = 0
            ElseIf ComboBoxBlankBlocks.SelectedIndex = 1 Then
                mAppIni.BlankBlocksOnce = 1
            Else
                mAppIni.BlankBlocksOnce = 8
            End If
            mAppIni.EraseCheckBadBlockOnce = CheckBoxEraseCheckBadBlock.Checked
            mAppIni.EraseCheckBadBlockOnceByOne = CheckBoxEraseCheckBadBlockByOne.Checked
            mAppIni.EraseBlankOnce = CheckBoxEraseBlank.Checked
            mAppIni.ProgramVerifyOnce = CheckBoxProgramVerify.Checked
            ' The single-step verify flag is only updated for Program or Read operations. Other
            ' operations keep the stored value.
            If InStr(mShowType, "Program") > 0 Or InStr(mShowType, "Read") > 0 Then mAppIni.VerifyOnce = CheckBoxVerify.Checked
            If InStr(LCase(gcAppName), "eraselast") > 0 Then
                mAppIni.EraseLastOnce = CheckBoxEraseLast.Checked
                mAppIni.EraseLastCountOnce = ComboBoxEraseLastCount.SelectedIndex
            End If
        End If
        '*********************************************************************************************************************
        mAppIni.CheckUid = CheckBoxCheckUid.Checked
        mAppIni.StopByCid = CheckBoxStopByCId.Checked
        mAppIni.SkipBadBlockMode = ComboBoxSkipBadBlockMode.SelectedIndex
        ' The stop options are only taken from the controls while their panel is visible.
        ' Otherwise the loaded values are kept.
        If PanelOptionStop.Visible Then
            mAppIni.StopByGoodBlocks = CheckBoxStopByGoodBlocks.Checked
            mAppIni.StopByBadBlockCount = CheckBoxStopByBadBlockCount.Checked
            mAppIni.StopBySwapBits = CheckBoxStopBySwapBits.Checked
            mAppIni.AccessUserBlocks = CheckBoxAccessUserBlocks.Checked
        End If
        If PanelOptionBlankWrite.Visible Then
            mAppIni.WriteBlankBlock = CheckBoxWriteBlankBlock.Checked
            mAppIni.WriteBlankPage = CheckBoxWriteBlankPage.Checked
        End If
        '*********************************************************************************************************************
        mAppIni.UserBlockStart = CInt(ComboUserBlockStart.Text)
        mAppIni.UserBlockEnd = CInt(ComboUserBlockEnd.Text)
        mAppIni.GoodBlockStart(0) = CInt(ComboGoodBlockStart.Text)
        mAppIni.GoodBlockEnd(0) = CInt(ComboGoodBlockEnd.Text)
        ' The display strings map back to -1: "Each byte" for the address and "Non-FF" for the
        ' mark value.
        If ComboBadBlockMarkAddr.Text = "Each byte" Then mAppIni.BadBlockMarkAddr = -1 Else mAppIni.BadBlockMarkAddr = CInt(ComboBadBlockMarkAddr.Text)
        ' The mark value is read as hex by adding the "&H" prefix, so "FF" is stored as 255.
        If ComboBadBlockMarkValue.Text = "Non-FF" Then mAppIni.BadBlockMarkValue = -1 Else mAppIni.BadBlockMarkValue = CInt("&H" & ComboBadBlockMarkValue.Text)
        mAppIni.BadBlockMaxCound = CInt(ComboBadBlockMaxCound.Text)
        mAppIni.BadBlockMaxByPart = CheckBoxBadBlockMaxByPart.Checked
        '*********************************************************************************************************************
        mAppIni.SwBit = CInt(ComboSwBit.Text)
        mAppIni.SwByte = CInt(ComboSwByte.Text)
        '*********************************************************************************************************************
        mAppIni.IntEccEnable = CheckBoxIntEccEnable.Checked
        mAppIni.IntEccMode = ComboBoxIntEccMode.SelectedIndex
    End Sub
    ''' <summary>
    ''' Checks the rules in a fixed order. Each check only runs while s is still empty, so only the
    ''' first failed rule's message is shown.
    ''' </summary>
    Private Function CheckAppIni() As Boolean
        Dim FormWarning As New FormInfo
        Dim s As String = ""
        Dim WarningOnOk As Boolean = False
        FormWarning.Text = "警告"
        If s = "" AndAlso (InStr(mShowType, "Setting") > 0 Or InStr(mShowType, "Mass") > 0 Or InStr(mShowType, "Auto") > 0) AndAlso (CheckBoxCheckId.Checked = False And CheckBoxCheckBadBlock.Checked = False And CheckBoxErase.Checked = False And CheckBoxProgram.Checked = False And CheckBoxVerify.Checked = False) Then
            s = "没有选择烧录流程！ " & vbNewLine & "请重新选择..."
        End If
        If s = "" AndAlso (InStr(mShowType, "Setting") > 0 Or InStr(mShowType, "Mass") > 0 Or InStr(mShowType, "Auto") > 0) AndAlso (CheckBoxCheckId.Checked = False And CheckBoxCheckBadBlock.Checked = False And CheckBoxErase.Checked = False And CheckBoxProgram.Checked = False And CheckBoxVerify.Checked = False) Then
            s = "没有选择烧录流程！" & vbNewLine & "请重新选择..."
        End If
        ' With stop-by-good-blocks on, the good-block start must be 0 and the end must be at most
        ' the last block. With 1024 blocks, an end of 1024 fails.
        If s = "" AndAlso CheckBoxStopByGoodBlocks.Checked AndAlso (CInt(ComboGoodBlockStart.Text) > 0 Or CInt(ComboGoodBlockEnd.Text) > CInt(mDev.SizeNandBlockSum(0) - 1)) Then
            s = "设置错误在 [" & LabelGoodBlocks.Text & "]！" & vbNewLine & "请重新输入有效值..."
        End If
        ' The bad-block limit may be at most half the block count, using integer division. With
        ' 1024 blocks, 512 passes and 513 fails.
        If s = "" AndAlso CheckBoxStopByBadBlockCount.Checked AndAlso CInt(ComboBadBlockMaxCound.Text) > CInt(mDev.SizeNandBlockSum(0) \ 2) Then
            s = "设置错误在 [" & LabelBadBlockMaxCound.Text & "]！" & vbNewLine & "请重新输入有效值..."
        End If
        ' Outside Hardcopy mode, programming or verifying needs bad-block detection, either in the
        ' check step or in the erase step.
        If s = "" AndAlso (CheckBoxProgram.Checked And mAppIni.SkipBadBlockMode <> gBadBlockMode.Hardcopy) AndAlso (CheckBoxCheckBadBlock.Checked = False And CheckBoxEraseCheckBadBlock.Checked = False) Then
            s = "设置错误在 [" & CheckBoxProgram.Text & "]！" & vbNewLine & "没有选择【检测坏块】！" & vbNewLine & "请重新选择..."
        End If
        If s = "" AndAlso (CheckBoxVerify.Checked And mAppIni.SkipBadBlockMode <> gBadBlockMode.Hardcopy) AndAlso (CheckBoxCheckBadBlock.Checked = False And CheckBoxEraseCheckBadBlock.Checked = False) Then
            s = "设置错误在 [" & CheckBoxVerify.Text & "]！" & vbNewLine & "没有选择【检测坏块】！" & vbNewLine & "请重新选择..."
        End If
        ' WarningOnOk is False, so the condition below is always met. Any message shows the dialog
        ' and then returns False, whatever button was pressed.
        If s <> "" Then
            FormWarning.Info = s
            FormWarning.Lock = True
            FormWarning.ListVisible = False
            FormWarning.ShowDialog()
            If (WarningOnOk And (FormWarning.Yes Or FormWarning.Ok)) = False Then
                CheckAppIni = False
                Exit Function
            End If
        End If
        Return True
    End Function
    Private Sub ComboSpareAreaUsage_KeyPress(sender As Object, e As KeyPressEventArgs)
        ' Replacing the key with Chr(0) drops the keystroke, so nothing can be typed.
        e.KeyChar = Chr(0)
    End Sub
    Private Sub ComboBadBlockMaxCound_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBadBlockMaxCound.KeyPress
        ' The typed key is replaced by the result of GetKeyCharNumeral, which keeps free text in
        ' line with the CInt conversions in SaveAppIni.
        e.KeyChar = GetKeyCharNumeral(e.KeyChar)
    End Sub
    Private Sub ComboBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboSwByte.KeyPress, ComboSwBit.KeyPress, ComboBadBlockMarkValue.KeyPress, ComboBadBlockMarkAddr.KeyPress, ComboGoodBlockEnd.KeyPress, ComboGoodBlockStart.KeyPress, ComboUserBlockEnd.KeyPress, ComboUserBlockStart.KeyPress
        e.KeyChar = GetKeyCharNumeral(e.KeyChar)
    End Sub
    ''' <summary>
    ''' Both of these lists are index-based, so typing is blocked and only selection from the list
    ''' is possible.
    ''' </summary>
    Private Sub ComboBoxSkipBadBlockMode_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxSkipBadBlockMode.KeyPress, ComboBoxIntEccMode.KeyPress
        e.KeyChar = Chr(0)
    End Sub
    Private Sub ComboBadBlockMarkAddr_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBadBlockMarkAddr.SelectedIndexChanged
        ' "Each byte" sets the mark value to "00" and locks it. Any other address allows the value
        ' to be edited again.
        If ComboBadBlockMarkAddr.Text = "Each byte" Then
            ComboBadBlockMarkValue.Text = "00"
            ComboBadBlockMarkValue.Enabled = False
        Else
            ComboBadBlockMarkValue.Enabled = True
        End If
    End Sub
End Class
