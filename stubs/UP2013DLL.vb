' Stand-in for the programmer's driver UP2013DLL (not to be had): one simulated programmer with
' an SPI-NAND chip in each occupied socket, kept in memory and shared by every ClassDll. The
' device, the chips and the options come from the base folder's DAT\G0.DAT and DAT\L0.DAT.
Imports System.IO
Imports UP2013Module.ModuleDLL

Namespace UP2013DLL
    Public Enum mOpr
        Reset = 10
        ResetNand = 11
        Data = 23
        Wait = 24
        Ad = 35
    End Enum
    Public Enum mIpr
        Data = 22
    End Enum

    ''' <summary>
    ''' One simulated SPI-NAND chip: its array, OTP UID page, feature registers and command frame.
    ''' </summary>
    Friend Class SimChip
        Friend Desc As String
        Friend Id() As Byte
        Friend UidPage(511) As Byte
        Friend Mem() As Byte
        Friend FactoryBad As New List(Of Integer)
        Friend Reg(255) As Byte
        Friend Cache() As Byte
        Private mFrame As New List(Of Byte)

        Friend Sub New(ByVal desc As String, ByVal dev As gDeviceStructure)
            Dim f() As String = Split(desc, "|")
            Me.Desc = desc
            Id = HexBytes(f(0))
            Dim uid() As Byte = HexBytes(f(1))
            For k As Integer = 0 To 15
                For i As Integer = 0 To 15
                    UidPage(32 * k + i) = uid(i)
                    UidPage(32 * k + 16 + i) = uid(i) Xor &HFF
                Next
            Next
            ReDim Mem(CInt(dev.SizeNandBlockSum(0) * dev.SizeNandBlock(0)) - 1)
            For i As Integer = 0 To Mem.Length - 1
                Mem(i) = &HFF
            Next
            If f.Length > 2 Then
                For Each b As String In Split(f(2), ",")
                    If b.Trim <> "" Then FactoryBad.Add(CInt(b))
                Next
            End If
            For Each b As Integer In FactoryBad
                Mem(CInt(b * dev.SizeNandBlock(0) + dev.SizeNandMain(0))) = 0
            Next
            PowerOn()
        End Sub

        Friend Shared Function HexBytes(ByVal s As String) As Byte()
            s = Replace(Trim(s), " ", "")
            Dim b(s.Length \ 2 - 1) As Byte
            For i As Integer = 0 To b.Length - 1
                b(i) = CByte("&H" & s.Substring(2 * i, 2))
            Next
            Return b
        End Function

        ''' <summary>Power-on register defaults: blocks protected, ECC on.</summary>
        Friend Sub PowerOn()
            Reg(&HA0) = &H38 : Reg(&HB0) = &H10 : Reg(&HC0) = 0
            mFrame.Clear()
        End Sub
        Friend ReadOnly Property OtpMode As Boolean
            Get
                Return (Reg(&HB0) And &H40) <> 0
            End Get
        End Property

        Friend Sub OpenFrame()
            mFrame.Clear()
        End Sub
        ''' <summary>Clocks one byte in and returns the byte clocked out at the same time.</summary>
        Friend Function Clock(ByVal b As Byte) As Byte
            mFrame.Add(b)
            Dim n As Integer = mFrame.Count
            If n < 2 Then Return &HFF
            Select Case mFrame(0)
                Case &H9F
                    If n - 2 < Id.Length Then Return Id(n - 2)
                Case &HF, &H5
                    If n >= 3 Then Return Reg(mFrame(1))
                Case &HB, &H3
                    If n >= 5 AndAlso Cache IsNot Nothing Then
                        Dim col As Integer = (CInt(mFrame(1)) << 8 Or mFrame(2)) + n - 5
                        If col < Cache.Length Then Return Cache(col)
                    End If
            End Select
            Return &HFF
        End Function
        ''' <summary>A frame's command takes effect when the frame closes.</summary>
        Friend Sub CloseFrame(ByVal dev As gDeviceStructure)
            If mFrame.Count = 0 Then Return
            Select Case mFrame(0)
                Case &H1F
                    If mFrame.Count >= 3 Then Reg(mFrame(1)) = mFrame(2)
                Case &H13
                    If mFrame.Count >= 4 Then
                        If OtpMode Then
                            Cache = CType(UidPage.Clone, Byte())
                        Else
                            Dim row As Integer = CInt(mFrame(1)) << 16 Or CInt(mFrame(2)) << 8 Or mFrame(3)
                            Dim page As Long = dev.SizeNandPage(0)
                            ReDim Cache(CInt(page) - 1)
                            If row * page < Mem.Length Then Array.Copy(Mem, row * page, Cache, 0, page)
                        End If
                    End If
            End Select
            mFrame.Clear()
        End Sub

        ''' <summary>
        ''' Maps a run of call addresses (block and page frames of the call's own lengths) onto the
        ''' array, one page at a time: act(arrayOffset or -1, runOffset, count).
        ''' </summary>
        Friend Sub Walk(ByVal dev As gDeviceStructure, ByVal addr As Long, ByVal len As Integer, ByVal blockLen As Long, ByVal pageLen As Long, ByVal act As Action(Of Long, Integer, Integer))
            Dim physPage As Long = dev.SizeNandPage(0), physBlock As Long = dev.SizeNandBlock(0)
            Dim i As Integer = 0
            While i < len
                Dim a As Long = addr + i
                Dim blk As Long = a \ blockLen, page As Long = (a Mod blockLen) \ pageLen, col As Long = a Mod pageLen
                Dim n As Integer = CInt(Math.Min(pageLen - col, len - i))
                Dim inside As Integer = CInt(Math.Max(0, Math.Min(n, physPage - col)))
                Dim p As Long = blk * physBlock + page * physPage + col
                If page >= physBlock \ physPage OrElse p + inside > Mem.Length Then inside = 0
                If inside > 0 Then act(p, i, inside)
                If n > inside Then act(-1, i + inside, n - inside)
                i += n
            End While
        End Sub
    End Class

    ''' <summary>
    ''' The one simulated programmer behind every ClassDll: device, options and chips, locked
    ''' because jobs call it from worker threads.
    ''' </summary>
    Friend NotInheritable Class SimProgrammer
        Friend Shared ReadOnly Lock As New Object
        Friend Shared Dev As gDeviceStructure
        Friend Shared Opt As gOptionStructure
        Friend Shared Chips(8) As SimChip
        Friend Shared Selected As Integer
        Friend Shared FrameOpen As Boolean
        Friend Shared Loaded As Boolean
        Friend Shared LoadedFrom As String

        ''' <summary>Reads DAT\G0.DAT (device and chips) and DAT\L0.DAT (options).</summary>
        Friend Shared Function Load() As Boolean
            SyncLock Lock
                Dim g As Dictionary(Of String, String) = ReadDat("G0.DAT")
                Dim l As Dictionary(Of String, String) = ReadDat("L0.DAT")
                If g Is Nothing OrElse l Is Nothing Then Return False
                Dim d As gDeviceStructure
                d.Md = CInt(g("Md")) : d.types = g("types") : d.Manu = g("Manu") : d.Device = g("Device")
                d.Package = g("Package") : d.Adapter = g("Adapter") : d.BlockFormat = g("BlockFormat")
                d.IdManuNand = g("IdManuNand") : d.IdDevNand = g("IdDevNand") : d.IdManuNor = g("IdManuNor")
                d.SizeNandMain = Longs(g("SizeNandMain")) : d.SizeNandSpare = Longs(g("SizeNandSpare"))
                d.SizeNandBlockSum = Longs(g("SizeNandBlockSum"))
                d.SizeNandPage = Longs(g("SizeNandMain")) : d.SizeNandBlock = Longs(g("PagesPerBlock"))
                ReDim d.SizeNand(d.SizeNandMain.Length - 1) : ReDim d.SizeNor(d.SizeNand.Length - 1) : ReDim d.BwNand(d.SizeNand.Length - 1)
                For i As Integer = 0 To d.SizeNand.Length - 1
                    d.SizeNandPage(i) = d.SizeNandMain(i) + d.SizeNandSpare(i)
                    d.SizeNandBlock(i) = d.SizeNandBlock(i) * d.SizeNandPage(i)
                    d.SizeNand(i) = d.SizeNandBlock(i) * d.SizeNandBlockSum(i)
                    d.SizeAll += d.SizeNand(i)
                    d.BwNand(i) = 8
                Next
                Dev = d
                Dim o As gOptionStructure
                o.Language = l("Language") : o.BufferPath = gcBasePath & "\" & l("BufferPath") : o.LogPath = gcBasePath & "\" & l("LogPath")
                o.MdNc = New Integer() {CInt(l("MdNc"))}
                ReDim o.SelectArea(d.SizeNand.Length) : o.SelectArea(0) = True
                o.CheckTouch = CBool(l("CheckTouch")) : o.CheckShort = CBool(l("CheckShort")) : o.Alarm = CBool(l("Alarm")) : o.Beep = CBool(l("Beep"))
                o.PulseNand = CInt(l("PulseNand")) : o.TimeOutNand = CInt(l("TimeOutNand")) : o.TimeEraseNand = CInt(l("TimeEraseNand"))
                o.Vcc = CInt(l("Vcc")) : o.VccQ = CInt(l("VccQ")) : o.VccIO = CInt(l("VccIO")) : o.Vpp = CInt(l("Vpp"))
                o.Vcce = CInt(l("Vcce")) : o.Vccqe = CInt(l("Vccqe")) : o.MaxMa = CInt(l("MaxMa"))
                o.MaxMaEn = CBool(l("MaxMaEn")) : o.VccCheckEn = CBool(l("VccCheckEn")) : o.VccqCheckEn = o.VccCheckEn : o.VppCheckEn = o.VccCheckEn
                o.ChecksumAlgo = "CheckSum32"
                Opt = o
                ' A chip whose description is unchanged stays in its socket with its data.
                For i As Integer = 0 To Chips.Length - 1
                    Dim desc As String = Nothing
                    g.TryGetValue("Chip" & (i + 1), desc)
                    If desc Is Nothing Then
                        Chips(i) = Nothing
                    ElseIf Chips(i) Is Nothing OrElse Chips(i).Desc <> desc OrElse LoadedFrom <> gcBasePath Then
                        Chips(i) = New SimChip(desc, d)
                    End If
                Next
                Loaded = True
                LoadedFrom = gcBasePath
                Return True
            End SyncLock
        End Function
        Private Shared Function ReadDat(ByVal name As String) As Dictionary(Of String, String)
            Dim fn As String = gcBasePath & "\DAT\" & name
            If Not File.Exists(fn) Then Return Nothing
            Dim r As New Dictionary(Of String, String)
            For Each line As String In File.ReadAllLines(fn)
                Dim k As Integer = line.IndexOf("="c)
                If k > 0 AndAlso Not line.StartsWith(";") Then r(line.Substring(0, k).Trim) = line.Substring(k + 1).Trim
            Next
            Return r
        End Function
        Private Shared Function Longs(ByVal s As String) As Long()
            Return Array.ConvertAll(Split(s, ","), Function(x) CLng(x))
        End Function
        Friend Shared Function EnsureLoaded() As Boolean
            If Loaded AndAlso LoadedFrom = gcBasePath Then Return True
            Return Load()
        End Function
        ''' <summary>The sockets of a mask that hold a chip.</summary>
        Friend Shared Function Present(ByVal md As Integer) As Integer
            Dim r As Integer = 0
            For i As Integer = 0 To 7
                If (md And (1 << i)) <> 0 AndAlso Chips(i) IsNot Nothing Then r = r Or (1 << i)
            Next
            Return r
        End Function
        Friend Shared Function First(ByVal md As Integer) As SimChip
            For i As Integer = 0 To 7
                If (md And (1 << i)) <> 0 Then Return Chips(i)
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' The driver: bus and block calls on the simulated chips, power, touch and the programmer's
    ''' identity. Success is 1; per-socket results come back in rmd and the result arrays.
    ''' </summary>
    Public Class ClassDll
        Public Enum eVppRampTime
            Vpp00ms = 0
        End Enum
        Public Event ReportDll(ByVal rep As String)
        Private mDev As gDeviceStructure
        Private mOpt As gOptionStructure

        Public Property Dev As gDeviceStructure
            Get
                Return mDev
            End Get
            Set(ByVal value As gDeviceStructure)
                mDev = value
            End Set
        End Property
        Public Property Opt As gOptionStructure
            Get
                Return mOpt
            End Get
            Set(ByVal value As gOptionStructure)
                mOpt = value
            End Set
        End Property
        ''' <summary>A user cancel is the caller's own; the driver answers cancel only for a lost link.</summary>
        Public WriteOnly Property Cancel As Boolean
            Set(ByVal value As Boolean)
            End Set
        End Property

#Region "Connect"
        Public Function GetDat() As Boolean
            Return SimProgrammer.Load()
        End Function
        Public Function GetDev() As Boolean
            If Not SimProgrammer.EnsureLoaded() Then Return False
            mDev = SimProgrammer.Dev
            Return True
        End Function
        Public Function GetOpt() As Boolean
            If Not SimProgrammer.EnsureLoaded() Then Return False
            mOpt = SimProgrammer.Opt
            Return True
        End Function
        ''' <summary>Sends this instance's options to the programmer, which keeps them.</summary>
        Public Sub SetOpt()
            SyncLock SimProgrammer.Lock
                SimProgrammer.Opt = mOpt
            End SyncLock
        End Sub
        Public Sub rc()
        End Sub
        Public Sub dg(ByVal n As Integer)
        End Sub
        Public Sub dt(ByVal n As Integer)
        End Sub
        Public Function rmi(ByRef version As String, ByRef checksum As String, ByRef dtm As DateTime, ByRef length As Integer, ByRef romCheckLen As Integer) As gRes
            If Not SimProgrammer.EnsureLoaded() Then Return gRes.Fail
            version = "UP848P-SIM V1.00" : checksum = "5A3C" : dtm = New DateTime(2026, 1, 1) : length = 65536 : romCheckLen = length
            Return gRes.Success
        End Function
        ''' <summary>The two adapters and the master socket.</summary>
        Public Sub rai(ByVal version() As String, ByVal checksum() As String, ByVal dtm() As DateTime, ByVal length() As Integer, ByVal romCheckLen() As Integer)
            Dim names() As String = {"AD848-SPI V1.0", "AD848-SPI V1.0", "MS848 V1.0"}
            For i As Integer = 0 To 2
                version(i) = names(i) : checksum(i) = Hex(&H1000 + i) : dtm(i) = New DateTime(2026, 1, 1) : length(i) = 4096 : romCheckLen(i) = 4096
            Next
        End Sub
#End Region

#Region "Bus"
        ''' <summary>10 frame (0 opens, 1 closes), 35 socket mask, 23/24 byte out, 20 CE select.</summary>
        Public Sub Op(ByVal code As Integer, ByVal value As Integer)
            SyncLock SimProgrammer.Lock
                Select Case code
                    Case mOpr.Reset
                        For Each c As SimChip In SimProgrammer.Chips
                            If c Is Nothing Then Continue For
                            If value = 0 And Not SimProgrammer.FrameOpen Then c.OpenFrame()
                            If value <> 0 And SimProgrammer.FrameOpen Then c.CloseFrame(SimProgrammer.Dev)
                        Next
                        SimProgrammer.FrameOpen = (value = 0)
                    Case mOpr.Ad
                        SimProgrammer.Selected = value
                    Case mOpr.Data, mOpr.Wait
                        If SimProgrammer.FrameOpen Then
                            For i As Integer = 0 To 7
                                If (SimProgrammer.Selected And (1 << i)) <> 0 AndAlso SimProgrammer.Chips(i) IsNot Nothing Then SimProgrammer.Chips(i).Clock(CByte(value And &HFF))
                            Next
                        End If
                End Select
            End SyncLock
        End Sub
        ''' <summary>22 clocks one byte in from the first selected socket; an empty one reads FF.</summary>
        Public Function Ip(ByVal code As Integer) As Integer
            SyncLock SimProgrammer.Lock
                Dim c As SimChip = SimProgrammer.First(SimProgrammer.Selected)
                If c Is Nothing Or Not SimProgrammer.FrameOpen Then Return &HFF
                Return c.Clock(&HFF)
            End SyncLock
        End Function
#End Region

#Region "Programmer"
        Public Function SetTimeout(ByVal pulse As Integer, ByVal timeout As Integer, ByVal ms As Integer) As gRes
            Return gRes.Pass
        End Function
        Public Function SetMd(ByVal md As Integer) As gRes
            Return gRes.Pass
        End Function
        Public Function SelectCeNand(ByVal ce As Integer) As gRes
            Return gRes.Pass
        End Function
        Public Function dlOne(ByVal libNo As Integer) As gRes
            Return gRes.Pass
        End Function
        Public Function PowerOnOneByOne(ByVal md As Integer, ByVal vpp As Boolean, ByRef mdOver As Integer, ByVal over() As Byte) As gRes
            SyncLock SimProgrammer.Lock
                For i As Integer = 0 To 7
                    If (md And (1 << i)) <> 0 AndAlso SimProgrammer.Chips(i) IsNot Nothing Then SimProgrammer.Chips(i).PowerOn()
                Next
            End SyncLock
            mdOver = 0
            For i As Integer = 0 To over.Length - 1
                over(i) = 0
            Next
            Return gRes.Pass
        End Function
        Public Function PowerOn0Ms(ByVal md As Integer, ByVal vpp As Boolean, ByRef mdOver As Integer, ByVal over() As Byte) As gRes
            Return PowerOnOneByOne(md, vpp, mdOver, over)
        End Function
        Public Function ResetHard() As gRes
            Return gRes.Pass
        End Function
        Public Sub PowerOff()
        End Sub
        Public Sub LedOn(ByVal okMask As Integer, ByVal ngMask As Integer, ByVal mode As Integer)
        End Sub
        Public Sub LedOff(ByVal mode As Integer)
        End Sub
        Public Sub LedMasterCard(ByVal a As Boolean, ByVal b As Boolean)
        End Sub
        Public Sub BeepGood()
        End Sub
        Public Sub BeepError()
        End Sub
        Public Function CheckForTouch(ByVal a As Integer, ByVal md As Integer) As gRes
            Return gRes.Pass
        End Function
        Public Sub CheckForUnTouch(ByVal a As Integer)
        End Sub
        ''' <summary>
        ''' Contact: the sockets that hold a chip. ts has four hex characters a socket for nine
        ''' sockets (eight and the master): FFFF in contact, 0000 not.
        ''' </summary>
        Public Function CheckTouch(ByRef ts As String, ByRef touchOk As Integer, ByRef touchOcv As Integer) As gRes
            SyncLock SimProgrammer.Lock
                touchOk = SimProgrammer.Present(&HFF)
            End SyncLock
            touchOcv = 0
            ts = ""
            For i As Integer = 0 To 8
                ts &= If((touchOk And (1 << i)) <> 0, "FFFF", "0000")
            Next
            Threading.Thread.Sleep(20)
            Return gRes.Ok
        End Function
        Public Function CheckUnTouch(ByRef ts As String, ByRef jo As Integer, ByRef jv As Integer) As gRes
            Dim r As gRes = CheckTouch(ts, jo, jv)
            jv = 0
            Return r
        End Function
#End Region

#Region "Block"
        Private Function Sockets(ByVal md As Integer) As List(Of Integer)
            Dim r As New List(Of Integer)
            For i As Integer = 0 To 7
                If (md And (1 << i)) <> 0 AndAlso SimProgrammer.Chips(i) IsNot Nothing Then r.Add(i)
            Next
            Return r
        End Function
        Private Function BlockLenOf(ByVal pageLen As Integer) As Long
            Return CLng(pageLen) * (SimProgrammer.Dev.SizeNandBlock(0) \ SimProgrammer.Dev.SizeNandPage(0))
        End Function
        Private Function ReadChip(ByVal c As SimChip, ByVal addr As Long, ByVal len As Integer, ByVal blockLen As Long, ByVal pageLen As Integer) As Byte()
            Dim b(len - 1) As Byte
            If c.OtpMode Then
                Array.Copy(c.UidPage, 0, b, 0, Math.Min(len, c.UidPage.Length))
                Return b
            End If
            c.Walk(SimProgrammer.Dev, addr, len, blockLen, pageLen, Sub(p, i, n)
                                                                      If p < 0 Then
                                                                          For k As Integer = i To i + n - 1
                                                                              b(k) = &HFF
                                                                          Next
                                                                      Else
                                                                          Array.Copy(c.Mem, p, b, i, n)
                                                                      End If
                                                                  End Sub)
            Return b
        End Function
        ''' <summary>Programming can only clear bits; a factory-bad block fails.</summary>
        Private Function ProgramChip(ByVal c As SimChip, ByVal data() As Byte, ByVal addr As Long, ByVal len As Integer, ByVal blockLen As Long, ByVal pageLen As Integer) As Boolean
            If c.FactoryBad.Contains(CInt(addr \ blockLen)) Then Return False
            c.Walk(SimProgrammer.Dev, addr, len, blockLen, pageLen, Sub(p, i, n)
                                                                      If p >= 0 Then
                                                                          For k As Integer = 0 To n - 1
                                                                              c.Mem(p + k) = c.Mem(p + k) And data(i + k)
                                                                          Next
                                                                      End If
                                                                  End Sub)
            Return True
        End Function
        ''' <summary>True when every swByte-byte sector differs from want in at most swBit bits.</summary>
        Private Shared Function Within(ByVal got() As Byte, ByVal want() As Byte, ByVal swBit As Integer, ByVal swByte As Integer) As Boolean
            If swByte <= 0 Then swByte = got.Length
            Dim bits As Integer = 0
            For i As Integer = 0 To got.Length - 1
                If i Mod swByte = 0 Then bits = 0
                Dim x As Integer = got(i) Xor If(want Is Nothing, &HFF, want(i))
                While x <> 0
                    bits += x And 1 : x >>= 1
                End While
                If bits > swBit Then Return False
            Next
            Return True
        End Function
        Private Shared Function FromFile(ByVal fs As FileStream, ByVal fileOffset As Long, ByVal len As Integer) As Byte()
            Dim b(len - 1) As Byte
            For i As Integer = 0 To len - 1
                b(i) = &HFF
            Next
            fs.Seek(fileOffset, SeekOrigin.Begin)
            Dim got As Integer = 0, n As Integer
            Do
                n = fs.Read(b, got, len - got)
                got += n
            Loop While n > 0 AndAlso got < len
            Return b
        End Function

        ''' <summary>
        ''' bbv(j) bit clear: block start+j is bad on that socket (mark byte not FF; with markAddr
        ''' -1, "each byte", any spare byte of the first page).
        ''' </summary>
        Public Function CheckNandBadBlock(ByVal startBlock As Integer, ByVal count As Integer, ByVal bw As Integer, ByVal blockLen As Integer, ByVal pageLen As Integer, ByVal markAddr As Integer, ByVal md As Integer, ByVal bbv() As Byte) As gRes
            Dim at As Integer = If(markAddr < 0, CInt(SimProgrammer.Dev.SizeNandMain(0)), markAddr)
            SyncLock SimProgrammer.Lock
                For j As Integer = 0 To count - 1
                    bbv(j) = &HFF
                    For Each s As Integer In Sockets(md)
                        If ReadChip(SimProgrammer.Chips(s), CLng(startBlock + j) * blockLen + at, If(markAddr < 0, pageLen - at, 1), blockLen, pageLen).Any(Function(b) b <> &HFF) Then bbv(j) = bbv(j) And Not CByte(1 << s)
                    Next
                Next
            End SyncLock
            Return gRes.KR_OK
        End Function
        ''' <summary>Erases where bbTable's bit is set; bbState bit clear: erase failed.</summary>
        Public Function EraseNandBlock(ByVal startBlock As Integer, ByVal count As Integer, ByVal blockLen As Integer, ByVal pageLen As Integer, ByVal md As Integer, ByVal bbTable() As Byte, ByVal bbState() As Byte) As gRes
            SyncLock SimProgrammer.Lock
                Dim d As gDeviceStructure = SimProgrammer.Dev
                For j As Integer = 0 To count - 1
                    bbState(j) = &HFF
                    For Each s As Integer In Sockets(md)
                        If (bbTable(j) And (1 << s)) = 0 Then Continue For
                        Dim c As SimChip = SimProgrammer.Chips(s)
                        If c.FactoryBad.Contains(startBlock + j) Then
                            bbState(j) = bbState(j) And Not CByte(1 << s)
                        ElseIf startBlock + j < d.SizeNandBlockSum(0) Then
                            For k As Long = (startBlock + j) * d.SizeNandBlock(0) To (startBlock + j + 1) * d.SizeNandBlock(0) - 1
                                c.Mem(CInt(k)) = &HFF
                            Next
                        End If
                    Next
                Next
            End SyncLock
            Return gRes.KR_OK
        End Function
        ''' <summary>rmd: the sockets whose block at addr(i) is erased within the tolerance.</summary>
        Public Function BlankNand(ByVal addr() As Long, ByVal blockLen As Integer, ByVal pageLen As Integer, ByVal md As Integer, ByRef rmd As Integer, ByVal swBit As Integer, ByVal swByte As Integer) As gRes
            Dim r As Integer = 0
            SyncLock SimProgrammer.Lock
                For Each s As Integer In Sockets(md)
                    If Within(ReadChip(SimProgrammer.Chips(s), addr(s), blockLen, blockLen, pageLen), Nothing, swBit, swByte) Then r = r Or (1 << s)
                Next
            End SyncLock
            rmd = r
            Return gRes.Done
        End Function
        Public Function ReadNand(ByVal buf() As Byte, ByVal addr As Long, ByVal len As Integer, ByVal pageLen As Integer, ByVal md As Integer, ByRef rmd As Integer) As gRes
            SyncLock SimProgrammer.Lock
                rmd = SimProgrammer.Present(md)
                Dim c As SimChip = SimProgrammer.First(rmd)
                If c IsNot Nothing Then Array.Copy(ReadChip(c, addr, len, BlockLenOf(pageLen), pageLen), buf, len)
            End SyncLock
            Return gRes.Done
        End Function
        Public Function ReadNand(ByVal fs As FileStream, ByVal fileOffset As Long, ByVal addr As Long, ByVal len As Integer, ByVal pageLen As Integer, ByVal md As Integer, ByRef rmd As Integer) As gRes
            Dim b(len - 1) As Byte
            Dim r As gRes = ReadNand(b, addr, len, pageLen, md, rmd)
            fs.Seek(fileOffset, SeekOrigin.Begin)
            fs.Write(b, 0, len)
            Return r
        End Function
        Public Function WriteNand(ByVal buf() As Byte, ByVal addr() As Long, ByVal len As Integer, ByVal pageLen As Integer, ByVal md As Integer, ByRef rmd As Integer) As gRes
            Dim r As Integer = 0
            SyncLock SimProgrammer.Lock
                For Each s As Integer In Sockets(md)
                    If ProgramChip(SimProgrammer.Chips(s), buf, addr(s), len, BlockLenOf(pageLen), pageLen) Then r = r Or (1 << s)
                Next
            End SyncLock
            rmd = r
            Return gRes.Pass
        End Function
        Public Function WriteNand(ByVal fs As FileStream, ByVal fileOffset As Long, ByVal addr() As Long, ByVal len As Integer, ByVal pageLen As Integer, ByVal md As Integer, ByRef rmd As Integer) As gRes
            Return WriteNand(FromFile(fs, fileOffset, len), addr, len, pageLen, md, rmd)
        End Function
        ''' <summary>rmd: the sockets whose data at addr(i) matches the file within the tolerance.</summary>
        Public Function VerifyNand(ByVal fs As FileStream, ByVal fileOffset As Long, ByVal addr() As Long, ByVal len As Integer, ByVal pageLen As Integer, ByVal md As Integer, ByRef rmd As Integer, ByVal swBit As Integer, ByVal swByte As Integer) As gRes
            Dim want() As Byte = FromFile(fs, fileOffset, len)
            Dim r As Integer = 0
            SyncLock SimProgrammer.Lock
                For Each s As Integer In Sockets(md)
                    If Within(ReadChip(SimProgrammer.Chips(s), addr(s), len, BlockLenOf(pageLen), pageLen), want, swBit, swByte) Then r = r Or (1 << s)
                Next
            End SyncLock
            rmd = r
            Return gRes.Pass
        End Function
#End Region
    End Class
End Namespace
