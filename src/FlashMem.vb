' Sends byte sequences to a device through NandDriver.Op, reads bytes back through NandDriver.Ip,
' and appends timestamped lines to log files under mOpt.LogPath. Every transaction opens with
' Op(10, 0) and closes with Op(10, 1); the unlock and read routines first pass a target value to
' Op(35, ...). ClassApp keeps its own device and option copies and pushes them into its ClassFlash
' instance through property setters. It also loads INI, data, device and option settings once each
' unless forced. FlashDoWork runs a named ClassFlash operation on a new thread, and ClassFlash's
' ReportFlash events are re-raised as ReportApp.
Imports UP2013Module.ModuleDLL
Imports System.Threading
Imports System.IO
Partial Friend Class ClassFlash
#Region "Variable"
    ''' <summary>
    ''' Only Md is read here: SpiSet1P(dat) passes it to Op(35, ...) before its transaction.
    ''' </summary>
    Private Report2 As gReportStructure
    ''' <summary>
    ''' Only types is read here; both SpiSet1P overloads do nothing unless it equals "SPINAND" in
    ''' any letter case.
    ''' </summary>
    Private mDev As gDeviceStructure
    ''' <summary>
    ''' LogPath from here picks the folder for both log writers.
    ''' </summary>
    Private mOpt As gOptionStructure
#End Region
#Region "SpiNandUnlock"
    ''' <summary>
    ''' Three framed steps: &amp;HFF followed by a 10 ms wait, then &amp;H1F &amp;HA0 with 0
    ''' followed by a 20 ms wait, then &amp;H1F &amp;HB0 with the ECC byte, each write preceded by
    ''' its own &amp;H6 transaction. The ECC byte is 24 with eccEn and 8 without, that is base 8
    ''' with 16 added for ECC on. Returns True unconditionally since nothing is read back.
    ''' </summary>
    Private Function SpiNandUnlock_ECCB008(ByVal smd As Integer, ByVal eccEn As Boolean) As Boolean
        NandDriver.Op(10, 1)
        ' smd goes to Op(35, ...) as given, whereas the read routines pass 2 raised to their
        ' index.
        NandDriver.Op(35, smd)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &HFF)
        NandDriver.Op(10, 1)
        Thread.Sleep(10)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &HA0)
        NandDriver.Op(23, &H0) 'status=0
        NandDriver.Op(10, 1)
        Thread.Sleep(20)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &HB0)
        If eccEn Then
            NandDriver.Op(23, 24) 'ECC on
        Else
            NandDriver.Op(23, 8) 'ECC off
        End If
        NandDriver.Op(10, 1)

        Return True
    End Function
    ''' <summary>
    ''' Same sequence as SpiNandUnlock_ECCB008, but the byte sent after &amp;HB0 is the fixed value
    ''' 1.
    ''' </summary>
    Private Function SpiNandUnlock_ECCB001(ByVal smd As Integer, ByVal eccEn As Boolean) As Boolean
        NandDriver.Op(10, 1)
        NandDriver.Op(35, smd)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &HFF)
        NandDriver.Op(10, 1)
        Thread.Sleep(10)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &HA0)
        NandDriver.Op(23, &H0) 'status=0
        NandDriver.Op(10, 1)
        Thread.Sleep(20)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &HB0)
        NandDriver.Op(23, &H1) 'ECC on /0x01
        NandDriver.Op(10, 1)

        Return True
    End Function
    ''' <summary>
    ''' Runs the ECCB001 sequence, waits 20 ms, then adds a fourth transaction after &amp;H1F
    ''' &amp;H90 whose byte is 16 with eccEn or 0 without.
    ''' </summary>
    Private Function SpiNandUnlock_ECC9010(ByVal smd As Integer, ByVal eccEn As Boolean) As Boolean
        NandDriver.Op(10, 1)
        NandDriver.Op(35, smd)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &HFF)
        NandDriver.Op(10, 1)
        Thread.Sleep(10)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &HA0)
        NandDriver.Op(23, &H0) 'status=0
        NandDriver.Op(10, 1)
        Thread.Sleep(20)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &HB0)
        NandDriver.Op(23, &H1) 'ECC on /0x01
        NandDriver.Op(10, 1)
        Thread.Sleep(20)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &H90)
        If eccEn Then
            NandDriver.Op(23, 16) 'ECC on / 16
        Else
            NandDriver.Op(23, 0)  'ECC off / 0
        End If
        NandDriver.Op(10, 1)

        Return True
    End Function

    ''' <summary>
    ''' Friend, unlike the other variants, so other code in the assembly can call it. The &amp;HB0
    ''' byte is 17 with eccEn and 1 without, 16 added to base 1 just as ECCB008 adds it to base 8.
    ''' </summary>
    Friend Function SpiNandUnlock_ECCB011(ByVal smd As Integer, ByVal eccEn As Boolean) As Boolean
        NandDriver.Op(10, 1)
        NandDriver.Op(35, smd)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &HFF)
        NandDriver.Op(10, 1)
        Thread.Sleep(10)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &HA0)
        NandDriver.Op(23, &H0) 'status=0
        NandDriver.Op(10, 1)
        Thread.Sleep(20)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &HB0)
        If eccEn Then
            NandDriver.Op(23, 17) 'ECC on
        Else
            NandDriver.Op(23, 1)  'ECC off
        End If
        NandDriver.Op(10, 1)

        Return True
    End Function

#End Region
#Region "SpiSet1P"
    ''' <summary>
    ''' Returns True without sending anything for any other device type. Otherwise it writes 0 after
    ''' &amp;H1F &amp;HB0, then sends &amp;HFF and waits 10 ms; unlike the overload it issues no
    ''' Op(35, ...) first.
    ''' </summary>
    Private Function SpiSet1P() As Boolean
        If UCase(mDev.types) <> "SPINAND" Then
            Return True
        End If
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &HB0)
        NandDriver.Op(23, 0)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, 255)
        NandDriver.Op(10, 1)
        Thread.Sleep(10)

        Return True
    End Function
    ''' <summary>
    ''' Passes Report2.Md to Op(35, ...), writes the caller's byte after &amp;H1F &amp;HB0 and waits
    ''' 20 ms; no &amp;HFF step follows, unlike the parameterless overload.
    ''' </summary>
    Private Function SpiSet1P(ByVal dat As Byte) As Boolean
        If UCase(mDev.types) <> "SPINAND" Then
            Return True
        End If
        NandDriver.Op(10, 1)
        NandDriver.Op(35, Report2.Md)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H1F)
        NandDriver.Op(23, &HB0)
        NandDriver.Op(23, dat)
        NandDriver.Op(10, 1)
        Thread.Sleep(20)

        Return True
    End Function
#End Region
#Region "SpiReadRegister"
    ''' <summary>
    ''' adno becomes a one-hot target value, so adno 0 gives 1 and adno 3 gives 8. After &amp;HA5
    ''' and a 0 byte, entries are read within one framed transaction as interleaved pairs, LBA byte
    ''' then PBA byte, until datLba is full. datPba must be at least as long as datLba or the loop
    ''' throws; both arrays are filled in place, not resized.
    ''' </summary>
    Private Function SpiReadBbmLut(ByVal adno As Integer, ByRef datLba() As Byte, ByRef datPba() As Byte) As Boolean
        NandDriver.Op(10, 1)
        NandDriver.Op(35, Math.Pow(2, adno))

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &HFF)
        NandDriver.Op(10, 1)
        Thread.Sleep(10)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &HA5)
        NandDriver.Op(23, &H0)
        For i = 0 To datLba.Length - 1
            ' Masking keeps only the low 8 bits of what Ip returns, so each value fits a Byte.
            datLba(i) = NandDriver.Ip(22) And &HFF 'Lba
            datPba(i) = NandDriver.Ip(22) And &HFF 'Pba
        Next i
        NandDriver.Op(10, 1)

        Return True
    End Function
    ''' <summary>
    ''' Sends &amp;HFF and waits 10 ms, then reads one byte each for &amp;HA0, &amp;HB0 and &amp;HC0
    ''' into srd(0), srd(1) and srd(2), each in its own framed transaction. srd must already hold at
    ''' least three elements. Always returns True.
    ''' </summary>
    Private Function SpiReadRegister(ByVal adNo As Integer, ByRef srd() As Byte) As Boolean
        NandDriver.Op(10, 1)
        NandDriver.Op(35, Math.Pow(2, adNo))

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &HFF)
        NandDriver.Op(10, 1)
        Thread.Sleep(10)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H6)
        NandDriver.Op(10, 1)
        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H5)
        NandDriver.Op(23, &HA0)
        srd(0) = NandDriver.Ip(22) And &HFF
        NandDriver.Op(10, 1)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H5)
        NandDriver.Op(23, &HB0)
        srd(1) = NandDriver.Ip(22) And &HFF
        NandDriver.Op(10, 1)

        NandDriver.Op(10, 0)
        NandDriver.Op(23, &H5)
        NandDriver.Op(23, &HC0)
        srd(2) = NandDriver.Ip(22) And &HFF
        NandDriver.Op(10, 1)

        Return True
    End Function
#End Region
#Region "SaveLog"
    ''' <summary>
    ''' Appends one line (current time, a comma, logtext) to a file named per site and per day; the
    ''' folder is created if missing and a trailing backslash is added when LogPath lacks one. no is
    ''' zero-based, so site 0 writes to "Up848ProLog Site1 ...". Month and day are not zero-padded,
    ''' so single-digit values give one-digit fields in the name.
    ''' </summary>
    Private Sub SaveLogSite(ByVal no As Integer, ByVal logtext As String)
        Dim curday As String = Now.Year.ToString & "-" & Now.Month.ToString & "-" & Now.Day.ToString

        Dim logFile As String
        Dim dir As String
        dir = mOpt.LogPath
        If Right(dir, 1) <> "\" Then dir = dir & "\"
        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If
        logFile = dir & "Up848ProLog Site" & (no + 1).ToString & " " & curday & ".log"
        My.Computer.FileSystem.WriteAllText(logFile, Now.ToString & ", " & logtext & vbCrLf, True)
    End Sub

    ''' <summary>
    ''' Same as SaveLogSite but every call appends to one shared "Normal" file per day.
    ''' </summary>
    Private Sub SaveLogNormal(ByVal logtext As String)
        Dim curday As String = Now.Year.ToString & "-" & Now.Month.ToString & "-" & Now.Day.ToString

        Dim logFile As String
        Dim dir As String
        dir = mOpt.LogPath
        If Right(dir, 1) <> "\" Then dir = dir & "\"
        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If
        logFile = dir & "Up848ProLog " & "Normal " & curday & ".log"
        My.Computer.FileSystem.WriteAllText(logFile, Now.ToString & ", " & logtext & vbCrLf, True)
    End Sub
#End Region
End Class
Public Class ClassApp
    Inherits System.MarshalByRefObject
    ''' <summary>
    ''' Returning Nothing gives this remoting object an unlimited lease, so it is not disconnected
    ''' after idle time.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
    Public Event ReportApp(ByVal rep As String)
    ''' <summary>
    ''' WithEvents lets ReportFlash below handle this instance's ReportFlash event.
    ''' </summary>
    Private WithEvents clsFlash As New ClassFlash

#Region "Property"
    ''' <summary>
    ''' The setter stores the value here and also hands it to clsFlash; the getter reads only the
    ''' local copy.
    ''' </summary>
    Property Dev() As gDeviceStructure
        Get
            Return mDev
        End Get
        Set(value As gDeviceStructure)
            mDev = value
            clsFlash.Dev = mDev
        End Set
    End Property
    Property Opt() As gOptionStructure
        Get
            Return mOpt
        End Get
        Set(ByVal value As gOptionStructure)
            mOpt = value
            clsFlash.Opt = value
        End Set
    End Property
    ''' <summary>
    ''' Reads the options straight from clsFlash rather than the local copy, and turns any exception
    ''' into False.
    ''' </summary>
    Function GetOpt(ByRef opt As gOptionStructure) As Boolean
        Try
            opt = clsFlash.Opt
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' These properties keep no state of their own and forward to clsFlash; write-only setters are
    ''' paired with Get-prefixed read-only getters.
    ''' </summary>
    Property Ok() As Boolean
        Get
            Return clsFlash.Ok
        End Get
        Set(ByVal Value As Boolean)
            clsFlash.Ok = Value
        End Set
    End Property
    WriteOnly Property Cancel() As Boolean
        Set(ByVal value As Boolean)
            clsFlash.Cancel = value
        End Set
    End Property
    ReadOnly Property GetCancel() As Boolean
        Get
            Return clsFlash.Cancel
        End Get
    End Property
    WriteOnly Property RetryStartByAuto() As Integer
        Set(ByVal value As Integer)
            clsFlash.RetryStartByAuto = value
        End Set
    End Property
    ReadOnly Property GetRetryStartByAuto() As Integer
        Get
            Return clsFlash.RetryStartByAuto
        End Get
    End Property

    WriteOnly Property StartByAuto() As Integer
        Set(ByVal value As Integer)
            clsFlash.StartByAuto = value
        End Set
    End Property
    ReadOnly Property GetStartByAuto() As Integer
        Get
            Return clsFlash.StartByAuto
        End Get
    End Property
    WriteOnly Property RetryByAuto() As Integer
        Set(ByVal value As Integer)
            clsFlash.RetryByAuto = value
        End Set
    End Property
    ReadOnly Property GetRetryByAuto() As Integer
        Get
            Return clsFlash.RetryByAuto
        End Get
    End Property
    WriteOnly Property VerifyByAuto() As Integer
        Set(ByVal value As Integer)
            clsFlash.VerifyByAuto = value
        End Set
    End Property
    ReadOnly Property GetVerifyByAuto() As Integer
        Get
            Return clsFlash.VerifyByAuto
        End Get
    End Property
    WriteOnly Property StopByAuto() As Boolean
        Set(ByVal value As Boolean)
            clsFlash.StopByAuto = value
        End Set
    End Property
    ReadOnly Property GetStopByAuto() As Boolean
        Get
            Return clsFlash.StopByAuto
        End Get
    End Property

    WriteOnly Property ShowTouch() As Boolean
        Set(ByVal value As Boolean)
            clsFlash.ShowTouch = value
        End Set
    End Property

    WriteOnly Property ReConnect() As Boolean
        Set(ByVal value As Boolean)
            clsFlash.ReConnect = value
        End Set
    End Property

#End Region
#Region "Private Variable"
    Private mDev As gDeviceStructure
    Private mOpt As gOptionStructure
    Private mAppIni As AppIniStructure
    ''' <summary>
    ''' Each flag is set before its load runs, so a failed load is not retried by later calls unless
    ''' force is True.
    ''' </summary>
    Private mAlreadyGetAppIni As Boolean = False
    Private mAlreadyGetDat As Boolean
    Private mAlreadyGetDev As Boolean
    Private mAlreadyGetOpt As Boolean
#End Region
#Region "Function"
    ''' <summary>
    ''' Builds the INI path by dropping the last four characters of BufferPath and appending \INI\,
    ''' gcAppName and .ini, so "D:\Tool\Buf" gives "D:\Tool\INI\" followed by that name. A
    ''' BufferPath shorter than four characters makes Left throw. mAppIni reaches clsFlash only when
    ''' ReadAppIni succeeds; a skipped call returns True.
    ''' </summary>
    Function GetAppIni(ByVal force As Boolean) As Boolean
        Dim path As String
        If Not mAlreadyGetAppIni Or force Then
            mAlreadyGetAppIni = True
            path = Left(mOpt.BufferPath, mOpt.BufferPath.Length - 4) & "\INI\" & gcAppName & ".ini"
            Dim ret = ReadAppIni(False, mAppIni, mDev, mOpt, path)
            If ret Then
                clsFlash.AppIni = mAppIni
            End If
            Return ret
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns clsFlash.GetDat's result on the first or a forced call, True otherwise.
    ''' </summary>
    Function GetDat(ByVal force As Boolean) As Boolean
        If Not mAlreadyGetDat Or force Then
            mAlreadyGetDat = True
            Return clsFlash.GetDat()
        End If
        Return True
    End Function
    ''' <summary>
    ''' When skipped this returns True, like GetDat, GetOpt and GetAppIni. mDev is updated only on
    ''' success.
    ''' </summary>
    Friend Function GetDev(ByVal force As Boolean) As Boolean
        If Not mAlreadyGetDev Or force Then
            mAlreadyGetDev = True
            Dim ret = clsFlash.GetDev()
            If ret Then mDev = clsFlash.Dev
            Return ret
        End If
        Return True
    End Function
    ''' <summary>
    ''' Copies clsFlash.Opt into mOpt only on success; skipped calls return True.
    ''' </summary>
    Friend Function GetOpt(ByVal force As Boolean) As Boolean
        If Not mAlreadyGetOpt Or force Then
            mAlreadyGetOpt = True
            Dim ret = clsFlash.GetOpt()
            If ret Then mOpt = clsFlash.Opt
            Return ret
        End If
        Return True
    End Function
    ''' <summary>
    ''' Re-raises each ClassFlash report unchanged, on the thread that raised it.
    ''' </summary>
    Private Sub ReportFlash(rep As String) Handles clsFlash.ReportFlash
        RaiseEvent ReportApp(rep)
    End Sub
    ''' <summary>
    ''' Starts a new thread for each call and returns True at once, whatever the outcome; results
    ''' arrive only through ReportApp. Two calls in a row run at the same time against the same
    ''' clsFlash.
    ''' </summary>
    Function FlashDoWork(ByVal oper As String) As Boolean
        Dim mThread As New Thread(AddressOf Me.ThreadDowork)

        mThread.Start(oper)
        Return True
    End Function
    Delegate Sub VoidDelegate(rep As String)
    ''' <summary>
    ''' Oper is set to the requested name before dispatch, even for names with no Case, which then
    ''' do nothing else. "CheckId" and "TestFlash" both run CheckId and differ here only in Oper.
    ''' "Cancel" only sets clsFlash.Cancel, from its own thread.
    ''' </summary>
    Sub ThreadDowork(ByVal oper As Object)
        Dim progName As String
        progName = oper
        clsFlash.Oper = progName
        Select Case progName
            Case "Cancel"
                clsFlash.Cancel = True
            Case "MassProgram"
                clsFlash.MassProgram()
            Case "AutoProgram"
                clsFlash.AutoProgram()
            Case "CheckId", "TestFlash"
                clsFlash.CheckId()
            Case "ReadFlash"
                clsFlash.ReadFlash()
            Case "EraseFlash"
                clsFlash.EraseFlash()
            Case "BlankFlash"
                clsFlash.BlankFlash()
            Case "ProgramFlash"
                clsFlash.ProgramFlash()
            Case "VerifyFlash"
                clsFlash.VerifyFlash()
        End Select
    End Sub
#End Region
End Class
