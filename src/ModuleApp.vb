' Loads, defaults and saves the settings for erasing, programming and verifying NAND devices, and
' locates master parameter folders on disk. ReadAppIni fills an AppIniStructure from a Key=Value
' text file through GetS. When the file is missing or init is requested, it builds defaults from
' the device description, calling GetInitSwbit and IsUidSuport for device-derived values.
' WriteAppIni writes the same keys back in section order. The executing assembly name in gcAppName
' steers several defaults, so renaming the executable changes what a fresh configuration looks
' like.
Imports System.IO
Module ModuleApp
    Friend Const gcAppVersion As String = "V3.2.06.15"
    ''' <summary>
    ''' The executing assembly's name; ReadAppIni tests it by substring and by exact match to choose
    ''' defaults, so it acts as a build-variant switch.
    ''' </summary>
    Friend gcAppName As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
    Friend gcAppInfo As String = "Support read UID for specified device. Already initialized APP settings."

    ''' <summary>
    ''' Display names indexed by the gBadBlockMode values 0 to 2, the same numbers stored in
    ''' SkipBadBlockMode.
    ''' </summary>
    Friend gBbmName() As String = {"Skip Bad Block (跳过坏块)", "Partition (分区内跳过坏块)", "Hard Copy (硬拷贝)"} ' APP_SM需要
    ''' <summary>
    ''' Area labels carry a leading space so they can be appended directly after other text.
    ''' </summary>
    Friend gAreaName() As String = {" USER", " CE1", " CE2", " CE3", " PART", "", "", "", ""}

    Friend gcUser As gUserName

    ' 保存到 Ini File
    <Serializable()>
    Friend Structure AppIniStructure
        '[AppVersion]
        Public AppVersion As Integer
        '[Auto]
        Public ProNo As Integer
        Public AdNo As Integer
        Public CheckId As Boolean
        Public CheckUid As Boolean
        Public CheckBadBlock As Boolean
        Public CheckBadBlockByOne As Boolean
        Public Blank As Boolean
        Public BlankBlocks As Integer
        Public BlankErase As Boolean
        Public EraseAll As Boolean
        Public EraseCheckBadBlock As Boolean
        Public EraseCheckBadBlockByOne As Boolean
        Public EraseBlank As Boolean
        Public EraseBlankBlocks As Integer
        Public Program As Boolean
        Public ProgramVerify As Boolean
        Public Verify As Boolean
        Public VerifyA As Boolean
        Public EraseLast As Boolean
        Public EraseLastCount As Integer

        '[Once]
        Public ProNoOnce As Integer
        Public AdNoOnce As Integer
        Public CheckIdOnce As Boolean
        Public CheckUidOnce As Boolean
        Public CheckBadBlockOnce As Boolean
        Public CheckBadBlockOnceByOne As Boolean
        Public BlankOnce As Boolean
        Public BlankBlocksOnce As Long
        Public BlankEraseOnce As Boolean
        Public EraseCheckBadBlockOnce As Boolean
        Public EraseCheckBadBlockOnceByOne As Boolean
        Public EraseBlankOnce As Boolean
        Public EraseBlankBlocksOnce As Integer
        Public ProgramVerifyOnce As Boolean
        Public VerifyOnce As Boolean
        Public EraseLastOnce As Boolean
        Public EraseLastCountOnce As Integer
        Public StopByIdOnce As Boolean

        '[Setting]
        Public StopById As Boolean
        Public StopIdm As String
        Public StopIdv As String
        Public StopByCid As Boolean
        Public StopByGoodBlocks As Boolean
        Public StopByBadBlockCount As Boolean
        Public StopBySwapBits As Boolean
        Public AccessUserBlocks As Boolean
        Public WriteBlankBlock As Boolean
        Public WriteBlankPage As Boolean
        Public SetBadBlock As Boolean
        Public SetBadBlockValue As String

        '[Option]
        Public SkipBadBlockMode As Integer            '0--Skip,  1--Partition,  2--Hardcopy
        Public SpareChipEnable As Boolean
        Public SpareEnableSize As Integer
        Public SpareFileEnable As Boolean
        Public UserBlockStart As Integer
        Public UserBlockEnd As Integer
        Public GoodBlockGroups As Integer
        ''' <summary>
        ''' GoodBlockStart(i) and GoodBlockEnd(i) together form group i; ReadAppIni allocates 32
        ''' entries for each, and WriteAppIni needs them allocated.
        ''' </summary>
        Public GoodBlockStart() As Integer
        Public GoodBlockEnd() As Integer
        ' Bad Block Mark Address and Value: 用户准备、制作烧录文件中坏块标记区位置、标记坏块值
        Public BadBlockMarkAddr As Integer
        Public BadBlockMarkValue As Integer     ' 1、0xFF 或 非0xFF无效值; 2、Never equal Write: sng_BadBlockMark.
        'SwitchBit, SwitchByte:
        Public BadBlockMaxCound As Integer
        Public SwBit As Integer
        Public SwByte As Integer
        'Internal ECC
        Public IntEccEnable As Boolean
        Public IntEccMode As Integer        'Index of Internal Ecc Mode.
        ' New Add:  2017.06.14
        Public DataFileType As Integer
        Public BadBlockMaxByPart As Boolean
        ''' <summary>
        ''' Like SwBitValByPart, this array holds 32 entries after ReadAppIni and is saved as
        ''' numbered keys.
        ''' </summary>
        Public BadBlockMaxCoundByPart() As Integer
        Public SwBitByPart As Boolean
        Public SwBitValByPart() As Integer
    End Structure

    ''' <summary>
    ''' Values match SkipBadBlockMode and index gBbmName.
    ''' </summary>
    Friend Enum gBadBlockMode
        [Skip] = 0
        [Partition]
        [Hardcopy]
    End Enum

    ''' <summary>
    ''' Stored in DataFileType; the init defaults in ReadAppIni test Partition and SmtImage.
    ''' </summary>
    Friend Enum gDataFileType
        [Normal] = 0
        [Partition]
        [UpImage]
        [SmtImage]
    End Enum

    Friend Enum gUserName
        UpUser = 0
        ProShenzhen
        ProEvdatro
        ProSuzhou
        ProHuabei
        UpQuarara
        GaldetraSz
        ProTeltaFen
        GaldetraLanralin
    End Enum

    'Save APP as INI file
    Friend Function WriteAppIni(ByVal a As AppIniStructure, ByVal fn As String) As Boolean
        ' Lines collect in a fixed 8192-slot buffer with n as the next free index, each field
        ' becoming one Key=Value line under its bracketed section header. Booleans concatenate as
        ' True/False and numbers as decimal text, which ReadAppIni converts back. Any exception,
        ' such as a Nothing array field or more than 8192 lines, makes the function return False
        ' instead of throwing.
        Dim str(8191) As String, i As Integer, n As Integer = 0
        Try
            '[AppVersion]
            str(n) = "[AppVersion]" : n += 1
            str(n) = "Version=" & a.AppVersion : n += 1
            '[Auto]
            str(n) = "[Auto]" : n += 1
            str(n) = "ProNo=" & a.ProNo : n += 1
            str(n) = "AdNo=" & a.AdNo : n += 1
            str(n) = "CheckId=" & a.CheckId : n += 1
            str(n) = "CheckUid=" & a.CheckUid : n += 1
            str(n) = "CheckBadBlock=" & a.CheckBadBlock : n += 1
            str(n) = "CheckBadBlockByOne=" & a.CheckBadBlockByOne : n += 1
            str(n) = "Blank=" & a.Blank : n += 1
            str(n) = "BlankBlocks=" & a.BlankBlocks : n += 1
            str(n) = "BlankErase=" & a.BlankErase : n += 1
            str(n) = "EraseAll=" & a.EraseAll : n += 1
            str(n) = "EraseCheckBadBlock=" & a.EraseCheckBadBlock : n += 1
            str(n) = "EraseCheckBadBlockByOne=" & a.EraseCheckBadBlockByOne : n += 1
            str(n) = "EraseBlank=" & a.EraseBlank : n += 1
            str(n) = "EraseBlankBlocks=" & a.EraseBlankBlocks : n += 1
            str(n) = "Program=" & a.Program : n += 1
            str(n) = "ProgramVerify=" & a.ProgramVerify : n += 1
            str(n) = "Verify=" & a.Verify : n += 1
            str(n) = "VerifyA=" & a.VerifyA : n += 1
            str(n) = "EraseLast=" & a.EraseLast : n += 1
            str(n) = "EraseLastCount=" & a.EraseLastCount : n += 1
            '[Once]
            str(n) = "[Once]" : n += 1
            str(n) = "ProNoOnce=" & a.ProNoOnce : n += 1
            str(n) = "AdNoOnce=" & a.AdNoOnce : n += 1
            str(n) = "CheckIdOnce=" & a.CheckIdOnce : n += 1
            str(n) = "CheckUidOnce=" & a.CheckUidOnce : n += 1
            str(n) = "CheckBadBlockOnce=" & a.CheckBadBlockOnce : n += 1
            str(n) = "CheckBadBlockOnceByOne=" & a.CheckBadBlockOnceByOne : n += 1
            str(n) = "BlankOnce=" & a.BlankOnce : n += 1
            str(n) = "BlankBlocksOnce=" & a.BlankBlocksOnce : n += 1
            str(n) = "BlankEraseOnce=" & a.BlankEraseOnce : n += 1
            str(n) = "EraseCheckBadBlockOnce=" & a.EraseCheckBadBlockOnce : n += 1
            str(n) = "EraseCheckBadBlockOnceByOne=" & a.EraseCheckBadBlockOnceByOne : n += 1
            str(n) = "EraseBlankOnce=" & a.EraseBlankOnce : n += 1
            str(n) = "EraseBlankBlocksOnce=" & a.EraseBlankBlocksOnce : n += 1
            str(n) = "ProgramVerifyOnce=" & a.ProgramVerifyOnce : n += 1
            str(n) = "VerifyOnce=" & a.VerifyOnce : n += 1
            str(n) = "EraseLastOnce=" & a.EraseLastOnce : n += 1
            str(n) = "EraseLastCountOnce=" & a.EraseLastCountOnce : n += 1
            str(n) = "StopByIdOnce=" & a.StopByIdOnce : n += 1
            '[Setting]
            str(n) = "[Setting]" : n += 1
            str(n) = "StopById=" & a.StopById : n += 1
            str(n) = "StopIdm=" & a.StopIdm : n += 1
            str(n) = "StopIdv=" & a.StopIdv : n += 1
            str(n) = "StopByCid=" & a.StopByCid : n += 1
            str(n) = "StopByGoodBlocks=" & a.StopByGoodBlocks : n += 1
            str(n) = "StopByBadBlockCount=" & a.StopByBadBlockCount : n += 1
            str(n) = "StopBySwapBits=" & a.StopBySwapBits : n += 1
            str(n) = "AccessUserBlocks=" & a.AccessUserBlocks : n += 1
            str(n) = "WriteBlankBlock=" & a.WriteBlankBlock : n += 1
            str(n) = "WriteBlankPage=" & a.WriteBlankPage : n += 1
            str(n) = "SetBadBlock=" & a.SetBadBlock : n += 1
            str(n) = "SetBadBlockValue=" & a.SetBadBlockValue : n += 1
            '[Option]
            str(n) = "[Option]" : n += 1
            str(n) = "SkipBadBlockMode=" & a.SkipBadBlockMode : n += 1
            str(n) = "SpareChipEnable=" & a.SpareChipEnable : n += 1
            str(n) = "SpareEnableSize=" & a.SpareEnableSize : n += 1
            str(n) = "SpareFileEnable=" & a.SpareFileEnable : n += 1
            str(n) = "UserBlockStart=" & a.UserBlockStart : n += 1
            str(n) = "UserBlockEnd=" & a.UserBlockEnd : n += 1
            str(n) = "GoodBlockGroups=" & a.GoodBlockGroups : n += 1
            ' Each element gets its own indexed key, e.g. GoodBlockStart0 through GoodBlockStart31
            ' for the 32-slot arrays ReadAppIni allocates.
            For i = 0 To a.GoodBlockStart.Length - 1
                str(n) = "GoodBlockStart" & i & "=" & a.GoodBlockStart(i) : n += 1
            Next
            For i = 0 To a.GoodBlockEnd.Length - 1
                str(n) = "GoodBlockEnd" & i & "=" & a.GoodBlockEnd(i) : n += 1
            Next
            str(n) = "BadBlockMarkAddr=" & a.BadBlockMarkAddr : n += 1
            str(n) = "BadBlockMarkValue=" & a.BadBlockMarkValue : n += 1
            str(n) = "BadBlockMaxCound=" & a.BadBlockMaxCound : n += 1
            str(n) = "SwBit=" & a.SwBit : n += 1
            str(n) = "SwByte=" & a.SwByte : n += 1
            str(n) = "IntEccEnable=" & a.IntEccEnable : n += 1
            str(n) = "IntEccMode=" & a.IntEccMode : n += 1
            str(n) = "DataFileType=" & a.DataFileType : n += 1
            str(n) = "BadBlockMaxByPart=" & a.BadBlockMaxByPart : n += 1
            For i = 0 To a.BadBlockMaxCoundByPart.Length - 1
                str(n) = "BadBlockMaxCoundByPart" & i & "=" & a.BadBlockMaxCoundByPart(i) : n += 1
            Next
            str(n) = "SwBitByPart=" & a.SwBitByPart : n += 1
            For i = 0 To a.SwBitValByPart.Length - 1
                str(n) = "SwBitValByPart" & i & "=" & a.SwBitValByPart(i) : n += 1
            Next
            ' Trims the buffer to the n filled lines so WriteAllLines does not emit the unused
            ' slots as blank lines after the last key.
            ReDim Preserve str(n - 1)
            File.WriteAllLines(fn, str)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the text after '=' on the first line whose text before '=' equals key exactly; no
    ''' whitespace is trimmed. Lines that do not split into exactly two parts are skipped, including
    ''' section headers and values containing a second '='. With no match it returns "0", which the
    ''' callers' implicit conversions turn into 0 or False, so a missing key and a stored zero read
    ''' the same.
    ''' </summary>
    Private Function GetS(ByVal key As String, ByVal s() As String) As String
        Dim i As Integer, s2() As String
        For i = 0 To s.Length - 1
            s2 = Split(s(i), "=")
            If s2.Length = 2 Then
                If key = s2(0) Then
                    GetS = s2(1) : Exit Function
                End If
            End If
        Next i
        GetS = "0"
    End Function

    ''' <summary>
    ''' Fills a (ByRef) from fn, or builds defaults when init is True or the file does not exist.
    ''' Each field is first read with GetS and, when init holds, overwritten by a default, many of
    ''' them derived from the dev sizes, its manufacturer and device name, and gcAppName. The four
    ''' arrays are reallocated to 32 entries on every call, so the structure is ready for
    ''' WriteAppIni afterwards. Fields guarded by an app-name test keep their incoming values when
    ''' that test fails.
    ''' </summary>
    Friend Function ReadAppIni(ByVal init As Boolean, ByRef a As AppIniStructure, ByVal dev As UP2013Module.ModuleDLL.gDeviceStructure, ByRef opt As UP2013Module.ModuleDLL.gOptionStructure, ByVal fn As String) As Boolean
        Dim str(0) As String, i As Integer, s As String
        Try
            ' A missing file is treated like an explicit initialisation request.
            If File.Exists(fn) Then
                str = File.ReadAllLines(fn)
            Else
                init = True
            End If
            ' A single empty entry makes every GetS call below return "0", so the init defaults
            ' are applied on top of zero/False values.
            If init Then ReDim str(0)
            ' Arrays are sized before any reads because the indexed loops below, and WriteAppIni
            ' later, iterate over their lengths.
            a.GoodBlockGroups = 32
            ReDim a.GoodBlockStart(31)
            ReDim a.GoodBlockEnd(31)
            ReDim a.BadBlockMaxCoundByPart(31)
            ReDim a.SwBitValByPart(31)

            a.AppVersion = GetS("Version", str)
            If init Then a.AppVersion = 100        'Init
            a.ProNo = GetS("ProNo", str)
            a.AdNo = GetS("AdNo", str)
            a.CheckId = GetS("CheckId", str)
            If init Then a.CheckId = True
            s = GetS("CheckUid", str)
            ' A "0" here means the key was absent, since a stored value reads True or False. In
            ' that case a case-insensitive NAND_UID in the assembly name turns the check on. When
            ' init is set, the block at the end of the function replaces this result.
            If init Or s = "0" Then
                If InStr(UCase(gcAppName), "NAND_UID") > 0 Then a.CheckUid = True Else a.CheckUid = False
            Else
                a.CheckUid = s
            End If
            a.CheckBadBlock = GetS("CheckBadBlock", str)
            If init Then a.CheckBadBlock = True
            a.CheckBadBlockByOne = GetS("CheckBadBlockByOne", str)
            If init Then a.CheckBadBlockByOne = False
            a.Blank = GetS("Blank", str)
            If init Then a.Blank = True
            a.BlankBlocks = GetS("BlankBlocks", str)
            If init Then a.BlankBlocks = 0
            a.BlankErase = GetS("BlankErase", str)
            If init Then a.BlankErase = False
            a.EraseAll = GetS("EraseAll", str)
            a.EraseCheckBadBlock = GetS("EraseCheckBadBlock", str)
            If init Then a.EraseCheckBadBlock = True
            a.EraseCheckBadBlockByOne = GetS("EraseCheckBadBlockByOne", str)
            a.EraseBlank = GetS("EraseBlank", str)
            a.Program = GetS("Program", str)
            If init Then a.Program = True
            a.ProgramVerify = GetS("ProgramVerify", str)
            If init Then a.ProgramVerify = True
            a.Verify = GetS("Verify", str)
            If init Then a.Verify = True
            s = GetS("VerifyA", str)
            If init Or s = "0" Then
                a.VerifyA = True
            Else
                a.VerifyA = s
            End If
            s = GetS("EraseLast", str)
            ' The four EraseLast fields are only loaded or defaulted when the executable name
            ' contains "eraselast" in any case; otherwise they keep whatever a held on entry.
            If InStr(LCase(gcAppName), "eraselast") > 0 Then
                If init Or s = "0" Then
                    a.EraseLast = True
                Else
                    a.EraseLast = s
                End If
            End If
            s = GetS("EraseLastCount", str)
            If InStr(LCase(gcAppName), "eraselast") > 0 Then
                If init Or s = "0" Then
                    a.EraseLastCount = 0
                Else
                    a.EraseLastCount = s
                End If
            End If

            a.ProNoOnce = GetS("ProNoOnce", str)
            a.AdNoOnce = GetS("AdNoOnce", str)
            a.CheckIdOnce = GetS("CheckIdOnce", str)
            If init Then a.CheckIdOnce = True
            s = GetS("CheckUidOnce", str)
            If init Or s = "0" Then
                If InStr(gcAppName, "NAND_UID") > 0 Then a.CheckUidOnce = True Else a.CheckUidOnce = False
            Else
                a.CheckUidOnce = s
            End If
            a.CheckBadBlockOnce = GetS("CheckBadBlockOnce", str)
            If init Then a.CheckBadBlockOnce = True
            a.CheckBadBlockOnceByOne = GetS("CheckBadBlockOnceByOne", str)
            a.BlankOnce = GetS("BlankOnce", str)
            ' BlankBlocksOnce is a Long in the structure but is read through CInt, so stored
            ' values must fit the Integer range.
            a.BlankBlocksOnce = CInt(GetS("BlankBlocksOnce", str))
            If init Then a.BlankBlocksOnce = 0
            a.BlankEraseOnce = GetS("BlankEraseOnce", str)
            If init Then a.BlankEraseOnce = True
            a.EraseCheckBadBlockOnce = GetS("EraseCheckBadBlockOnce", str)
            If init Then a.EraseCheckBadBlockOnce = True
            a.EraseCheckBadBlockOnceByOne = GetS("EraseCheckBadBlockOnceByOne", str)
            a.EraseBlankOnce = GetS("EraseBlankOnce", str)
            a.EraseBlankBlocksOnce = GetS("EraseBlankBlocksOnce", str)
            If init Then a.EraseBlankBlocksOnce = 1
            a.ProgramVerifyOnce = GetS("ProgramVerifyOnce", str)
            If init Then a.ProgramVerifyOnce = True
            a.VerifyOnce = GetS("VerifyOnce", str)
            If init Then a.VerifyOnce = True
            s = GetS("EraseLastOnce", str)
            If InStr(LCase(gcAppName), "eraselast") > 0 Then
                If init Or s = "0" Then
                    a.EraseLastOnce = True
                Else
                    a.EraseLastOnce = s
                End If
            End If
            s = GetS("EraseLastCountOnce", str)
            If InStr(LCase(gcAppName), "eraselast") > 0 Then
                If init Or s = "0" Then
                    a.EraseLastCountOnce = 0
                Else
                    a.EraseLastCountOnce = s
                End If
            End If

            a.StopByIdOnce = GetS("StopByIdOnce", str)
            a.StopById = GetS("StopById", str)
            a.StopIdm = GetS("StopIdm", str)
            a.StopIdv = GetS("StopIdv", str)
            ' On init, stop-by-ID depends on the manufacturer string. GENERAL, NAND or SPINAND
            ' (any case) turn it off. Any other manufacturer turns it on and seeds the expected
            ' manufacturer and device IDs from dev. StopById itself is replaced again by the final
            ' init block.
            If init Then
                If UCase(dev.Manu) = "GENERAL" Or UCase(dev.Manu) = "NAND" Or UCase(dev.Manu) = "SPINAND" Then
                    a.StopByIdOnce = False : a.StopById = False
                Else
                    a.StopByIdOnce = True : a.StopById = True
                    a.StopIdm = dev.IdManuNand : a.StopIdv = dev.IdDevNand
                End If
            End If

            ' Unlike most fields, StopByCid ignores the file value entirely when init is True.
            s = GetS("StopByCid", str)
            If init Then
                a.StopByCid = True
            Else
                a.StopByCid = s
            End If
            a.StopByGoodBlocks = GetS("StopByGoodBlocks", str)
            If init Then a.StopByGoodBlocks = True
            a.StopByBadBlockCount = GetS("StopByBadBlockCount", str)
            If init Then a.StopByBadBlockCount = True
            a.StopBySwapBits = GetS("StopBySwapBits", str)
            a.AccessUserBlocks = GetS("AccessUserBlocks", str)
            a.WriteBlankBlock = GetS("WriteBlankBlock", str)
            If init Then
                If InStr(LCase(gcAppName), "eraselast") > 0 Then
                    a.WriteBlankBlock = True
                Else
                    a.WriteBlankBlock = False
                End If
            End If
            a.WriteBlankPage = GetS("WriteBlankPage", str)
            a.SetBadBlock = GetS("SetBadBlock", str)
            a.SetBadBlockValue = GetS("SetBadBlockValue", str)

            a.SkipBadBlockMode = GetS("SkipBadBlockMode", str)
            a.SpareChipEnable = GetS("SpareChipEnable", str)
            ' Spare handling defaults on only when the device reports a non-zero spare size for
            ' index 0; otherwise the False read from "0" stays.
            If init And dev.SizeNandSpare(0) > 0 Then a.SpareChipEnable = True
            a.SpareEnableSize = GetS("SpareEnableSize", str)
            If init Then a.SpareEnableSize = 64
            a.SpareFileEnable = GetS("SpareFileEnable", str)
            If init And dev.SizeNandSpare(0) > 0 Then a.SpareFileEnable = True
            a.UserBlockStart = GetS("UserBlockStart", str)
            a.UserBlockEnd = GetS("UserBlockEnd", str)
            ' The user range defaults to the whole device and is clamped to the last block index
            ' even when loaded, e.g. 1024 blocks give UserBlockEnd 1023.
            If init Then a.UserBlockEnd = dev.SizeNandBlockSum(0) - 1
            If (a.UserBlockEnd > CInt(dev.SizeNandBlockSum(0) - 1)) Then a.UserBlockEnd = CInt(dev.SizeNandBlockSum(0) - 1)
            a.GoodBlockGroups = GetS("GoodBlockGroups", str)
            ' The stored count is read but then fixed at 32 to match the array sizes, so all 32
            ' start/end pairs are loaded. Both arrays are zeroed first so that absent keys leave
            ' 0.
            a.GoodBlockGroups = 32
            For i = 0 To a.GoodBlockStart.Length - 1
                a.GoodBlockStart(i) = 0
                a.GoodBlockEnd(i) = 0
            Next
            ' A fresh configuration has one group covering blocks 0 to 1; loaded end values are
            ' clamped to the last block index, as UserBlockEnd is.
            If init Then
                a.GoodBlockStart(0) = 0
                a.GoodBlockEnd(0) = 1
            Else
                For i = 0 To a.GoodBlockGroups - 1
                    a.GoodBlockStart(i) = GetS("GoodBlockStart" & i, str)
                    a.GoodBlockEnd(i) = GetS("GoodBlockEnd" & i, str)
                    If a.GoodBlockEnd(i) > CInt(dev.SizeNandBlockSum(0) - 1) Then a.GoodBlockEnd(i) = CInt(dev.SizeNandBlockSum(0) - 1)
                Next
            End If
            a.BadBlockMarkAddr = GetS("BadBlockMarkAddr", str)
            If init Then a.BadBlockMarkAddr = dev.SizeNandMain(0)
            a.BadBlockMarkValue = GetS("BadBlockMarkValue", str)
            If init Then a.BadBlockMarkValue = 0
            a.BadBlockMaxCound = GetS("BadBlockMaxCound", str)
            ' This blocks\20 default is provisional: the init branch below calls GetInitSwbit,
            ' which overwrites BadBlockMaxCound with its own value.
            If init Then a.BadBlockMaxCound = dev.SizeNandBlockSum(0) \ 20
            a.SwBit = GetS("SwBit", str)
            a.SwByte = GetS("SwByte", str)
            '2015.10.08
            If init Then
                GetInitSwbit(dev, a.SwBit, a.SwByte, a.BadBlockMaxCound)
            Else
                ' Loaded values are kept only when SwBit is 0 to 511 and SwByte runs from 512 to
                ' one less than the page size; e.g. a 2112-byte page accepts SwByte 528 but not
                ' 2112. Outside these ranges, SwBit, SwByte and BadBlockMaxCound are all
                ' re-derived together.
                If a.SwBit < 0 OrElse a.SwBit >= 512 OrElse a.SwByte < 512 OrElse a.SwByte >= CInt(dev.SizeNandPage(0)) Then
                    GetInitSwbit(dev, a.SwBit, a.SwByte, a.BadBlockMaxCound)
                End If
            End If

            a.IntEccEnable = GetS("IntEccEnable", str)          '2015.06.09
            a.IntEccMode = GetS("IntEccMode", str)              '2015.06.09
            ' Internal ECC defaults on when the device has no spare area, and also whenever
            ' GetInitSwbit produced SwBit 0.
            If init Then
                If dev.SizeNandSpare(0) = 0 Then
                    a.IntEccEnable = True
                Else
                    a.IntEccEnable = False
                End If
                If a.SwBit = 0 Then a.IntEccEnable = True
            End If

            a.DataFileType = GetS("DataFileType", str)          '2016.04.07
            a.BadBlockMaxByPart = GetS("BadBlockMaxByPart", str)
            For i = 0 To a.BadBlockMaxCoundByPart.Length - 1
                a.BadBlockMaxCoundByPart(i) = GetS("BadBlockMaxCoundByPart" & i, str)
            Next
            a.SwBitByPart = GetS("SwBitByPart", str)
            For i = 0 To a.SwBitValByPart.Length - 1
                a.SwBitValByPart(i) = GetS("SwBitValByPart" & i, str)
            Next

            ' During init DataFileType was read from the empty line list and is Normal, so the
            ' mode follows the device name: PART gives Partition, otherwise HARD gives Hardcopy,
            ' otherwise Skip.
            If init Then
                If a.DataFileType = gDataFileType.SmtImage Or a.DataFileType = gDataFileType.Partition Or InStr(UCase(dev.Device), "PART") > 0 Then
                    a.SkipBadBlockMode = gBadBlockMode.Partition
                ElseIf InStr(UCase(dev.Device), "HARD") > 0 Then
                    a.SkipBadBlockMode = gBadBlockMode.Hardcopy
                Else
                    a.SkipBadBlockMode = gBadBlockMode.Skip
                End If
                ' Both per-partition switches are cleared by this single-line If whenever the file
                ' type is not SmtImage.
                If a.DataFileType <> gDataFileType.SmtImage Then a.BadBlockMaxByPart = False : a.SwBitByPart = False

                ' These UID and stop-by-ID defaults come last and override the earlier init
                ' values. The exact names SpiNAND and SpiNAND_EraseLast disable them and
                ' SpiNAND_UID enables them. Any other name asks IsUidSuport whether the device
                ' name matches its list.
                If gcAppName = "SpiNAND" Or gcAppName = "SpiNAND_EraseLast" Then
                    a.CheckUid = False
                    a.CheckUidOnce = False
                    a.StopById = False
                ElseIf gcAppName = "SpiNAND_UID" Then
                    a.CheckUid = True
                    a.CheckUidOnce = True
                    a.StopById = True
                Else
                    a.CheckUid = IsUidSuport(dev.Device)
                    a.CheckUidOnce = a.CheckUid
                    a.StopById = a.CheckUid
                End If
            End If
            Return True
        Catch ex As Exception
            ' Any conversion failure, such as non-numeric text for an Integer key, lands here and
            ' leaves a partly filled.
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    'Judge Device Suport Read UID
    Friend Function IsUidSuport(ByVal device As String, Optional ByVal manu As String = "", Optional ByRef mode As Integer = 0) As Boolean

        ' mode is written only when a manufacturer is passed: one specific name gives 1 and any
        ' other non-empty name gives 0. With the default empty manu, the caller's mode is left
        ' unchanged.
        If manu <> "" Then
            If manu = "WINBOND" Then
                mode = 1
            Else
                mode = 0
            End If
        End If
        ' Matching is by substring, so a full part number with a suffix still matches the shorter
        ' entry it contains.
        Dim supDev() As String = New String() {"PS25D1GA", "PS25D2GA", "F50D1G", "F50L2G", "W25N512", "W25N01G", "W25N02K", "W25N04K", "GD5F1GQ5", "GD5F2GQ5", "GD5F4GM5", "GD5F4GQ6", "DS35M12", "DS35M1G", "DS35M2G", "DS35M4G", "DS35Q12", "DS35Q1G", "DS35Q2G", "DS35Q4G"}
        Dim k As Integer
        For k = 0 To UBound(supDev)
            If InStr(device, supDev(k)) > 0 Then Exit For
        Next
        ' Exit For leaves k at the matching index; with no match the loop ends with k one past
        ' UBound, equal to supDev.Length, so the result is False.
        If k < supDev.Length Then
            Return True
        Else
            Return (False)
        End If
    End Function

    ' 拷贝主控机文件到工程
    Friend Function OpenMasterPar(ByVal bufferPath As String, ByVal masterPath As String) As Boolean
        Dim f As String
        ' Only a missing master folder returns False; copy failures are not caught and propagate
        ' to the caller.
        If Not IO.Directory.Exists(masterPath) Then Return False

        For Each f In My.Computer.FileSystem.GetFiles(masterPath, FileIO.SearchOption.SearchTopLevelOnly)
            ' Only top-level files are copied, overwriting same-named files in bufferPath, which
            ' must already exist.
            System.IO.File.Copy(f, bufferPath & "\" & IO.Path.GetFileName(f), True)
        Next
        Return (True)
    End Function

    ' 搜索Master机文件
    Friend Function ScanMasterPar(ByVal p As String, ByRef masterName() As String, ByVal cid As String) As Boolean
        Dim filePath As String
        Dim s() As String, s2() As String
        Dim n As Integer

        If Not IO.Directory.Exists(p) Then Return False

        ' masterName restarts as a single empty slot and grows by one per match; with no match it
        ' keeps that Nothing entry and the function returns False.
        ReDim masterName(0) : n = 0
        For Each filePath In My.Computer.FileSystem.GetFiles(p, FileIO.SearchOption.SearchAllSubDirectories)
            s = Split(filePath, "\")
            ' Every BUFFER0.PAR in any subfolder is inspected, with the name compared
            ' case-insensitively.
            If UCase(IO.Path.GetFileName(filePath)) = "BUFFER0.PAR" Then
                ' Only the first line is used, split on commas; an empty file gives Nothing, which
                ' splits into one element and is skipped. A line qualifies with exactly five
                ' fields and ScanMaster as the third; a non-empty cid must also equal the fourth.
                s2 = Split(File.ReadAllLines(filePath).FirstOrDefault, ",")
                If s2.Length = 5 Then
                    If s2(2) = "ScanMaster" Then
                        If cid = "" Then
                            ' The recorded name is the file's parent folder, e.g.
                            ' ...\Data\A01\BUFFER0.PAR gives A01.
                            ReDim Preserve masterName(n) : masterName(n) = s(s.Length - 2) : n += 1
                        ElseIf s2(3) = cid Then
                            ReDim Preserve masterName(n) : masterName(n) = s(s.Length - 2) : n += 1
                        End If
                    End If
                End If
            End If
        Next
        If n = 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Derives the switch bit, switch byte and bad-block limit for a device, returning all three
    ''' through ByRef. An explicit dev.BlockFormat takes precedence; otherwise the values are
    ''' computed from total size and page size. SPINAND devices without spare space are finally
    ''' forced to SwBit 0. Every path that completes returns True.
    ''' </summary>
    Friend Function GetInitSwbit(ByVal dev As UP2013Module.ModuleDLL.gDeviceStructure, ByRef swBit As Integer, ByRef swByte As Integer, ByRef badBlockMax As Integer) As Boolean
        Dim s() As String, tmp() As String
        Dim pageMain As Integer
        Dim pageSpare As Integer
        Dim pageSize As Integer
        Dim blockSize As Integer
        Dim blocks As Integer
        Dim maxTime As Integer
        Dim totalSize As Long
        Dim r As Boolean = False

        pageMain = dev.SizeNandMain(0)
        pageSpare = dev.SizeNandSpare(0)
        pageSize = dev.SizeNandPage(0)
        blockSize = dev.SizeNandBlock(0)
        blocks = dev.SizeNandBlockSum(0)
        ' Integer division by the page size throws when it is 0; ReadAppIni's handler then reports
        ' the error.
        maxTime = blockSize \ pageSize
        totalSize = dev.SizeNand(0)

        ' The limit starts at 2% of the blocks. "/" yields a Double rounded on assignment, e.g.
        ' 1024/50 = 20.48 gives 20 and 2048/50 = 40.96 gives 41.
        badBlockMax = blocks / 50
        'ByRef:
        If dev.BlockFormat <> "X" Then          'SPINAND.INI
            ' Any format other than X is parsed as bit/byte or bit/byte+max, e.g. 4/528+40 sets
            ' SwBit 4, SwByte 528 and the limit 40. Without a '/', the computed fallback below is
            ' used; non-numeric parts throw.
            tmp = Split(dev.BlockFormat, "/")
            If tmp.Length >= 2 Then

                swBit = tmp(0)
                s = Split(tmp(1), "+")
                swByte = s(0)
                If s.Length >= 2 Then badBlockMax = s(1)
                r = True
            End If
        End If
        If Not r Then
            ' Total sizes below 276,824,064 (256×1024×1024 plus 8×1024×1024) get SwBit 1, larger
            ' ones 4.
            If totalSize < 256 * 1024 * 1024 + 8 * 1024 * 1024 Then
                swBit = 1
            Else
                swBit = 4
            End If

            ' 528 is kept when it divides the page evenly, e.g. 2112 = 4×528. Otherwise fractions
            ' are tried by page size: pages above 8192 try 1/16, 1/8, 1/4 and 1/2; above 4096 try
            ' 1/8, 1/4, 1/2; smaller pages try 1/4, 1/2. The first even divisor wins, e.g. 8832/16
            ' = 552.
            swByte = 528                            'NAND param
            If pageSize Mod swByte > 0 Then
                If pageSize > 8192 Then             'Eg: Toshiba TC58NVG6D2FTA00  ( 8192 + 640 )
                    swByte = pageSize / 16
                    If pageSize Mod swByte > 0 Then
                        swByte = pageSize / 8
                    End If
                    If pageSize Mod swByte > 0 Then
                        swByte = pageSize / 4
                    End If
                    If pageSize Mod swByte > 0 Then
                        swByte = pageSize / 2
                    End If
                ElseIf pageSize > 4096 Then
                    swByte = pageSize / 8
                    If pageSize Mod swByte > 0 Then
                        swByte = pageSize / 4
                    End If
                    If pageSize Mod swByte > 0 Then
                        swByte = pageSize / 2
                    End If
                ElseIf pageSize = 2160 Then
                    swByte = 540                ' GD5F4GQ5 (24nm)
                Else
                    ' A non-integer quotient is rounded on assignment, fails the Mod test and
                    ' moves to the next fraction; e.g. 2176 is not a multiple of 528, so 2176/4 =
                    ' 544 is used.
                    swByte = pageSize / 4
                    If pageSize Mod swByte > 0 Then
                        swByte = pageSize / 2
                    End If
                End If
            End If
            r = True
        End If

        'SwitchBit: 芯片Spare区无空间时(0)时，才为(0).
        If UCase(dev.types) = "SPINAND" And (dev.SizeNandSpare(0) = 0 Or Mid(dev.BlockFormat, 1, 1) = "0") Then swBit = 0  '2017.01.16, 2017.01.26
        Return (r)
    End Function

    '  2017.04.06, 芯片已被加密时，读取特定配置文件中保存的用户编码。
    Friend Function GetOemUserName() As gUserName
        ' Marker files under the DAT folder of gcBasePath are checked in this fixed order, and the
        ' first one found decides the user. Suffixed names are tested before P848PRO.DAT and
        ' Y848PRO.DAT, so when several exist the earlier check wins. With none present the result
        ' is UpUser.
        Dim u As gUserName = ModuleApp.gUserName.UpUser
        If My.Computer.FileSystem.FileExists(UP2013Module.ModuleDLL.gcBasePath & "\DAT\P848PRO_HB.DAT") Then u = ModuleApp.gUserName.ProHuabei : Return u
        If My.Computer.FileSystem.FileExists(UP2013Module.ModuleDLL.gcBasePath & "\DAT\P848PRO_HX.DAT") Then u = ModuleApp.gUserName.ProEvdatro : Return u
        If My.Computer.FileSystem.FileExists(UP2013Module.ModuleDLL.gcBasePath & "\DAT\P848PRO_CW.DAT") Then u = ModuleApp.gUserName.ProTeltaFen : Return u
        If My.Computer.FileSystem.FileExists(UP2013Module.ModuleDLL.gcBasePath & "\DAT\P848PRO.DAT") Then u = ModuleApp.gUserName.ProShenzhen : Return u
        If My.Computer.FileSystem.FileExists(UP2013Module.ModuleDLL.gcBasePath & "\DAT\Y848PRO_LANRALIN.DAT") Then u = ModuleApp.gUserName.GaldetraLanralin : Return u
        If My.Computer.FileSystem.FileExists(UP2013Module.ModuleDLL.gcBasePath & "\DAT\Y848PRO.DAT") Then u = ModuleApp.gUserName.GaldetraSz : Return u
        If My.Computer.FileSystem.FileExists(UP2013Module.ModuleDLL.gcBasePath & "\DAT\U848PRO_UZ.DAT") Then u = ModuleApp.gUserName.UpQuarara : Return u
        Return u
    End Function
End Module
