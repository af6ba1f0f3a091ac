' Exposes the settings form's configuration as properties and builds status reports that it sends
' out through the ReportApp event. Callers set Dev and Opt before reporting: Dev picks area labels
' from the device's NAND size count, and Opt fills the report's identity, result arrays and INI
' path. AppComm, ReportAlarm and ReportSaveLog set a few fields of the shared mRep, then Report
' joins them into one string, raises the event and clears the one-shot fields.
Imports UP2013Module.ModuleDLL

Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form

#Region "===Declare"
    Public ReadOnly Property AppName As String
        Get
            AppName = gcAppName
        End Get

    End Property

    Public WriteOnly Property Dev As gDeviceStructure
        Set(ByVal Value As gDeviceStructure)
            mDev = Value
            ' One size gives USER and PART, two give CE0, CE1 and PART, and any other count gives
            ' four CE labels plus PART; the array always has nine entries padded with empty
            ' strings.
            If mDev.SizeNand.Length = 1 Then
                gAreaName = New String() {"USER", "PART", "", "", "", "", "", "", ""}
            ElseIf mDev.SizeNand.Length = 2 Then
                gAreaName = New String() {"CE0", "CE1", "PART", "", "", "", "", "", ""}
            Else
                gAreaName = New String() {"CE0", "CE1", "CE2", "CE3", "PART", "", "", "", ""}
            End If
        End Set
    End Property

    Public WriteOnly Property Master As Boolean
        Set(value As Boolean)
            mMaster = value
        End Set
    End Property

    Public WriteOnly Property ShowType As String
        Set(value As String)
            mShowType = value
        End Set
    End Property

    Public WriteOnly Property Opt As gOptionStructure
        Set(ByVal Value As gOptionStructure)
            mOpt = Value
            mLanguage = mOpt.Language
            ' BufferPath needs at least four characters, or Left receives a negative length and
            ' throws.
            mAppIniFileName = Microsoft.VisualBasic.Left(mOpt.BufferPath, mOpt.BufferPath.Length - 4) + "\INI\" + gcAppName + ".ini"
            mRep.AppId = mOpt.AppId
            mRep.MdNc = mOpt.MdNc(mRep.AppId)
            ' These arrays are sized here, so Opt must be set before InitReport or Report touch
            ' Res.
            ReDim mRep.Res(15)
            ReDim mRep.Tip(15)
            gcUser = GetOemUserName()
        End Set
    End Property

    Public ReadOnly Property Ok As Boolean
        Get
            Ok = mOk
        End Get
    End Property

    Public ReadOnly Property ProNo As Integer
        Get
            ProNo = mProNo
        End Get
    End Property

    Public WriteOnly Property Language As String
        Set(ByVal Value As String)
            mLanguage = Value
        End Set
    End Property
    Public Function Lang(ByVal chi As String, ByVal eng As String) As String
        ' Any language value other than exactly "English" returns the chi text.
        If mLanguage = "English" Then
            Lang = eng
        Else
            Lang = chi
        End If
    End Function

    Private Sub AppComm(ByVal OperType As String)
        mRep.Oper = OperType
        Report()
    End Sub
    Private Sub Report()
        Dim mOneStr As String
        Dim mTemp As String = ""
        Dim i As Integer
        ' Only results 0 to 7 are sent, joined by "++"; the fields are separated by "//", and
        ' Times is rounded to two decimals, so 3.456 becomes "3.46".
        For i = 0 To 6
            mTemp = mTemp & mRep.Res(i) & "++"
        Next
        mTemp = mTemp & mRep.Res(7)
        mOneStr = mRep.AppId & "//" & mRep.Oper & "//" & mTemp & "++" & mRep.ResAll & "//" & mRep.TipAll & "//" & mRep.Info & "//" & mRep.Log & "//" & mRep.Color & "//" & mRep.Prog & "//" & mRep.ProgText & "//" & Format(mRep.Times, "#0.00") & "//" & mRep.Ts
        RaiseEvent ReportApp(mOneStr)
        ' Prog, Res and Times carry over to the next report.
        mRep.Oper = "Nornal"
        mRep.Color = gColor.Green
        mRep.Info = ""
        mRep.Log = ""
        mRep.TipAll = ""
        mRep.ProgText = ""
    End Sub
    Private Sub InitReport()
        mRep.Oper = "Nornal"
        For i As Integer = 0 To 7
            mRep.Res(i) = gRes.Na
        Next
        mRep.TipAll = ""
        mRep.Info = ""
        mRep.Log = ""
        mRep.Color = gColor.Green
        mRep.Prog = 0.0
        mRep.ProgText = ""
        mRep.Times = 0.0
        mRep.Ts = ""
    End Sub

    Private Sub ReportAlarm(ByVal info As String)
        ' The eight-space indent and red color apply to this report only, since Report resets the
        ' color to green.
        mRep.Info = "        " + info
        mRep.Color = gColor.Red
        Report()
    End Sub
    Private Sub ReportSaveLog(ByVal info As String, ByVal normal As Boolean, ByVal mass As Boolean)
        ' Both flags may be set at once; with both false, only the operation tag changes.
        If normal Then
            mRep.Info = info
        End If
        If mass Then
            mRep.Log = info
        End If
        mRep.Oper = "SaveLogNormalMass"
        Report()
    End Sub
#End Region

End Class
