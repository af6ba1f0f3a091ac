Imports UP2013Module.ModuleDLL
Imports UP2013Module.ModuleDLL.Defines
Imports UP2013Module.ModuleDLL.Api
Imports ModuleApp

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base Form release its handle and controls even if disposing the
        ' component container throws.
        Try
            ' Only an explicit Dispose call passes True. On the finalizer path (False), other
            ' managed objects may already be finalized, so the container is left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents CheckBoxEraseCheckBadBlock As CheckBox
    Friend WithEvents CheckBoxErase As System.Windows.Forms.CheckBox
    Friend WithEvents PanelProgram As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxProgramVerify As CheckBox
    Friend WithEvents CheckBoxProgram As System.Windows.Forms.CheckBox
    Friend WithEvents PanelVerify As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxVerify As System.Windows.Forms.CheckBox
    Friend WithEvents PanelOptionBlankWrite As Panel
    Friend WithEvents PanelCheckBadBlock As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxEraseBlank As CheckBox
    Friend WithEvents ButtonSwBitBySetting As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents ComboBoxSkipBadBlockMode As ComboBox
    Friend WithEvents LabelSkipBadBlockMode As Label
    Friend WithEvents PanelBadBlockMax As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxBadBlockMaxByPart As System.Windows.Forms.CheckBox
    Friend WithEvents PanelSwBit As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxSwBitByPart As System.Windows.Forms.CheckBox
    Friend WithEvents PanelIntEcc As Panel
    Friend WithEvents CheckBoxIntEccEnable As CheckBox
    Friend WithEvents ComboBoxIntEccMode As ComboBox
    Friend WithEvents FlowLayoutPanel2 As FlowLayoutPanel
    Friend WithEvents PanelOptionStop As Panel
    Friend WithEvents CheckBoxStopBySwapBits As CheckBox
    Friend WithEvents CheckBoxStopByGoodBlocks As Windows.Forms.CheckBox
    Friend WithEvents CheckBoxStopByBadBlockCount As CheckBox
    Friend WithEvents PanelEraseLast As Panel
    Friend WithEvents CheckBoxEraseLast As CheckBox
    Friend WithEvents CheckBoxWriteBlankBlock As CheckBox
    Friend WithEvents Panel1 As Windows.Forms.Panel
    Friend WithEvents Panel2 As Windows.Forms.Panel
    Friend WithEvents ButtonQcVerifySetting As Windows.Forms.Button
    Friend WithEvents ButtonNewProgramSetting As Windows.Forms.Button
    Friend WithEvents CheckBoxCheckBadBlockByOne As Windows.Forms.CheckBox
    Friend WithEvents CheckBoxEraseCheckBadBlockByOne As Windows.Forms.CheckBox
    Friend WithEvents ComboBoxEraseLastCount As Windows.Forms.ComboBox
    Friend WithEvents CheckBoxCheckUid As CheckBox
    Friend WithEvents PanelOptionUid As Panel
    Friend WithEvents CheckBoxStopByCId As CheckBox

    Public Event ReportApp As ReportAppEventHandler

    Dim mDev As UP2013Module.ModuleDLL.gDeviceStructure
    Dim mMaster As Boolean
    Dim mAppIniFileName As String

    Dim mOpt As UP2013Module.ModuleDLL.gOptionStructure
    ''' <summary>
    ''' Starts False, so a window closed without changing it keeps the False state.
    ''' </summary>
    Dim mOk As Boolean = False
    Dim mProNo As Integer
    Dim mLanguage As String = "Chinese"
    Dim mRep As UP2013Module.ModuleDLL.gReportStructure
    Dim mUpdateAppDevOpt As Boolean = False
    Dim mShowType As String
    ''' <summary>
    ''' Starts True, so the form begins in the busy state before any handler clears it.
    ''' Reentrancy guard shared by all the handlers below. Setting a control's Checked, Text or
    ''' SelectedIndex inside a handler raises that control's change event again. While mBusy is
    ''' True, those nested events return without prompting, so a reverted choice is not confirmed a
    ''' second time. It also means the preset buttons and the UID handler can change other options
    ''' without those options' confirmations appearing.
    ''' </summary>
    Dim mBusy As Boolean = True
    Dim mAppIni As AppIniStructure
    Dim mTipType As String = ""
    Dim mFormCloseType As String = ""
    Dim mShowAbout As Boolean = False
    ''' <summary>
    ''' Created with each settings window and owned by it, so every FormSetting has its own message
    ''' box instance.
    ''' </summary>
    Dim frmMsg As FormMsgBox = New FormMsgBox

    ''' <summary>
    ''' Every WithEvents control above stays Nothing until InitializeComponent runs. Any setup that
    ''' touches controls must come after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
