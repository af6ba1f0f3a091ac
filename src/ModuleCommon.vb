' Gathers stateless helpers: INI file access and disk free-space queries that forward to the
' kernel32 declarations in SafeNativeMethods, keystroke filters that keep or blank a typed
' character, conversions between bytes, hex text and arrays of single-bit bytes, and string
' padding. The functions share no state and need no call order. The byte and string helpers index
' their inputs directly, so out-of-range offsets or lengths raise exceptions.
Imports System.Text.RegularExpressions
Module ModuleCommon

    '//操作系统全局
    Public Function WriteINI(ByVal Section As String, ByVal AppName As String, ByVal lpDefault As String, ByVal FileName As String) As Long
        ' Returns the Win32 result widened to Long: nonzero on success, zero on failure.
        Return SafeNativeMethods.WritePrivateProfileString(Section, AppName, lpDefault, FileName)
    End Function

    Public Function GetINI(ByVal Section As String, ByVal AppName As String, ByVal lpDefault As String, ByVal FileName As String) As String
        Dim str As String = ""
        ' Pads the buffer to 2048 spaces so the API has room to write into. The NUL-terminated
        ' value is then cut at the first Chr(0), so a missing key with an empty default yields an
        ' empty string.
        str = LSet(str, 2048)
        SafeNativeMethods.GetPrivateProfileString(Section, AppName, lpDefault, str, Len(str), FileName)
        Return Left(str, InStr(str, Chr(0)) - 1)
    End Function

    Public Function GetINI(ByVal Section As String, ByVal AppName As String, ByVal FileName As String) As String
        Dim str As String = ""
        str = LSet(str, 2048)
        Dim defStr As String = ""
        SafeNativeMethods.GetPrivateProfileString(Section, AppName, defStr, str, Len(str), FileName)
        Return Left(str, InStr(str, Chr(0)) - 1)
    End Function

    Public Function GetDiskFreeSpace(ByVal RootPathName As String, ByRef BytesFreeToCaller As Long, ByRef TotalBytes As Long, ByRef TotalFreeBytes As Long) As Long
        ' The three ByRef arguments receive byte counts from the API, and the return is nonzero on
        ' success.
        Return SafeNativeMethods.GetDiskFreeSpaceEx(RootPathName, BytesFreeToCaller, TotalBytes, TotalFreeBytes)
    End Function

    Public Function IsVbSdk() As Boolean
        Return False
    End Function

    '将整数转换为16进制字符串，并且以00开头，如0x00,0x01 -> '00','01'
    Public Function Hex00(ByVal d As Byte) As String
        ' Hex gives one or two uppercase digits, so only a single digit needs the zero: 10 gives
        ' "A", which becomes "0A".
        Dim str As String = Hex(d)
        If Len(str) = 1 Then str = "0" & str
        Return str
    End Function

    '将字节数组中的一段转换成16进制字符
    Public Function HexALL(ByVal d() As Byte, ByVal s As Integer, ByVal l As Integer) As String
        Dim n As Integer
        Dim str As String
        Dim res As String = ""

        ' Turns the count into the last offset: for d = {&H0A, &HFF}, s = 0 and l = 2, the
        ' function returns "0AFF".
        l -= 1
        For n = 0 To l
            str = Hex(d(s + n))
            If Len(str) = 1 Then str = "0" & str
            res &= str
        Next n
        Return res
    End Function

    Public Function GetKeyCharHex(ByVal keychar As Char) As Char
        ' Codes 0 to 26, which include control keys such as backspace (8), pass through unchanged.
        ' Any other character that fails the pattern becomes Nothing (Chr(0)), and a hex digit
        ' comes back upper-cased.
        If Asc(keychar) > 26 Then
            Dim r As New Regex("^[A-Fa-f0-9]+$")
            If Not r.IsMatch(keychar) Then
                keychar = Nothing
            Else
                keychar = UCase(keychar)
            End If
        End If
        Return keychar
    End Function

    Public Function GetKeyCharNumeral(ByVal keychar As Char) As Char
        If Asc(keychar) > 26 Then
            ' Same scheme as GetKeyCharHex, but only the digits 0 to 9 survive.
            Dim r As New Regex("^[0-9]+$")
            If Not r.IsMatch(keychar) Then
                keychar = Nothing
            Else
                keychar = UCase(keychar)
            End If
        End If
        Return keychar
    End Function

    Public Function GetKeyCharNumeralCommaDashes(ByVal keychar As Char) As Char
        If Asc(keychar) > 26 Then
            Dim r As New Regex("^[0-9,-]+$")
            If Not r.IsMatch(keychar) Then
                keychar = Nothing
            Else
                keychar = UCase(keychar)
            End If
        End If
        Return keychar
    End Function

    Public Function GetKeyCharPassword(ByVal keychar As Char) As Char
        If Asc(keychar) > 26 Then
            ' \w keeps letters, digits and underscore.
            Dim r As New Regex("^\w+$")
            If Not r.IsMatch(keychar) Then
                keychar = Nothing
            Else
                keychar = UCase(keychar)
            End If
        End If
        Return keychar
    End Function

    Public Function BitToString(ByVal d() As Byte) As String
        Dim n As Integer
        Dim str As String
        Dim res As String = ""
        For n = d.Length - 1 To 0 Step -1
            str = Hex(d(n))
            res &= str
        Next n
        Return res
    End Function

    Public Function StringGetBytes(ByVal str As String) As Byte()
        Return System.Text.Encoding.Unicode.GetBytes(str)
    End Function

    Public Function StringToBytes(ByVal str As String) As Byte()
        Dim res() As Byte
        Dim n As Integer
        Dim temp As String
        ' One byte per pair of hex characters, so "0AFF" gives {10, 255}. A trailing odd character
        ' is ignored, and a non-hex pair makes CByte throw.
        ReDim res(str.Length \ 2 - 1)
        For n = 0 To str.Length \ 2 - 1
            temp = Mid(str, n * 2 + 1, 2)
            res(n) = CByte("&H" & temp)
        Next n
        Return res
    End Function

    '将字节转化成8位2进制
    Public Function ByteToBits(ByVal Bytes As Byte) As Byte()
        Dim n, d As Integer
        Dim res(7) As Byte
        d = Bytes
        For n = 0 To 7
            ' Bit 0 goes to res(0), so the array is least significant bit first: 6 gives
            ' {0,1,1,0,0,0,0,0}.
            If (d And 1) > 0 Then res(n) = 1 Else res(n) = 0
            d = d \ 2
        Next n
        Return res
    End Function

    Public Function ByteToBits(ByVal data As Integer) As String
        Dim n, d As Integer
        Dim str() As Byte
        ReDim str(7)
        d = data
        Dim result As String = ""
        For n = 0 To 7
            ' Fills from index 7 downward so the text reads most significant bit first: 6 gives
            ' "00000110".
            If (d And 1) > 0 Then str(7 - n) = 1 Else str(7 - n) = 0
            d = d \ 2
        Next n
        For n = 0 To 7
            result = result & Hex(str(n))
        Next n
        Return result
    End Function
    Public Function ByteToBits(ByVal data As Integer, ByRef reStr As String) As Byte()
        Dim n, d As Integer
        Dim resB() As Byte
        ReDim resB(7)
        d = data
        reStr = ""
        For n = 0 To 7
            If (d And 1) > 0 Then resB(n) = 1 Else resB(n) = 0
            ' Both the array and reStr are least significant bit first, so 6 gives "01100000".
            reStr = reStr & (Hex(resB(n)))
            d = d \ 2
        Next n
        Return resB
    End Function

    '将一些字节转化成2进制
    Public Function BytesToBits(ByVal Bytes() As Byte, ByVal start As Integer, ByVal len As Integer) As Byte()
        Return BytesToBits(Bytes, start, len, False)
    End Function

    Public Function BytesToBits(ByVal Bytes() As Byte, ByVal start As Integer, ByVal len As Integer, ByVal little2big As Boolean) As Byte()
        Dim n, d, s As Integer
        ' Each source byte fills eight slots starting at n * 8, least significant bit first.
        Dim res(len * 8 - 1) As Byte
        For n = 0 To len - 1
            s = Bytes(start + n)
            For d = 0 To 7
                If (s And 1) > 0 Then res(n * 8 + d) = 1 Else res(n * 8 + d) = 0
                s = s \ 2
            Next d
        Next n
        ' Reversing the whole array puts the last byte's top bit first: for {&H01, &H02}, the ones
        ' at 0 and 9 move to 15 and 6.
        If little2big Then
            Dim resBig(res.Length - 1) As Byte
            For n = 0 To len * 8 - 1
                resBig(n) = res(len * 8 - 1 - n)
            Next
            For n = 0 To len * 8 - 1
                res(n) = resBig(n)
            Next
        End If
        Return res
    End Function

    Public Function AddPre00(ByVal str As String) As String
        ' Left-pads to two characters with zeros, so "A" gives "0A". A longer string makes the
        ' Substring length negative and throws.
        Return "00".Substring(0, 2 - str.Length) & str
    End Function
    Public Function AddPreString(ByVal str As String, ByVal pre As String, ByVal revlen As Integer) As String
        Dim tempstr As String = ""
        For i = 0 To revlen - 1
            tempstr &= pre
        Next
        ' Repeats pre revlen times and keeps enough of it to pad str to revlen, so ("7", "0", 3)
        ' gives "007".
        Return tempstr.Substring(0, revlen - str.Length) & str
    End Function
    Public Function AddSufString(ByVal str As String, ByVal suf As String, ByVal revlen As Integer) As String
        Dim tempstr As String = ""
        For i = 0 To revlen - 1
            tempstr &= suf
        Next
        Return str & tempstr.Substring(0, revlen - str.Length)
    End Function

End Module
