Imports GALNEVIA

Public Class JobTests
    ''' <summary>ClassApp as FormApp joins it: the connect, then the options set after it.</summary>
    Public Class Session
        Public ReadOnly App As New ClassApp
        Public ReadOnly Reports As New List(Of String())
        Public ReadOnly BasePath As String
        Public Sub New(Optional ByVal edit As Func(Of String, String) = Nothing, Optional ByVal ini As String = Nothing)
            BasePath = Base.Fresh(edit)
            If ini IsNot Nothing Then File.WriteAllText(Path.Combine(BasePath, "INI", "GALNEVIA.ini"), ini)
            AddHandler App.ReportApp, Sub(r)
                                          SyncLock Reports
                                              Reports.Add(Split(r, "//"))
                                          End SyncLock
                                      End Sub
            App.GetDev(True)
            App.GetOpt(True)
            App.GetAppIni(True)
            App.GetDat(True)
            App.Opt = App.Opt
        End Sub
        ''' <summary>Starts the job as the toolbar does and returns its last line.</summary>
        Public Function Run(ByVal oper As String) As String
            Dim n As Integer
            SyncLock Reports
                n = Reports.Count
            End SyncLock
            App.GetAppIni(True)
            App.FlashDoWork(oper)
            Dim t As DateTime = DateTime.Now.AddSeconds(120)
            While DateTime.Now < t
                SyncLock Reports
                    For i As Integer = n To Reports.Count - 1
                        If Reports(i)(4).Contains("总耗时") OrElse Reports(i)(4).Contains("用户取消") Then Return Reports(i)(4)
                    Next
                End SyncLock
                Threading.Thread.Sleep(50)
            End While
            Return "timeout"
        End Function
        Public ReadOnly Property Log As String
            Get
                SyncLock Reports
                    Return String.Join(vbLf, Reports.Select(Function(r) r(1) & ": " & r(4)).Where(Function(s) s.Length > 0))
                End SyncLock
            End Get
        End Property
        Public Function Buf(ByVal name As String) As String
            Return Path.Combine(BasePath, "BUF", name)
        End Function
    End Class

    ''' <summary>The image for 32 blocks of 64 pages of 2048+64 bytes: data in the main areas, spare areas FF.</summary>
    Public Shared Function Image(Optional ByVal seed As Integer = 1) As Byte()
        Dim data(32 * 135168 - 1) As Byte
        Dim r As New Random(seed)
        r.NextBytes(data)
        For p As Integer = 0 To 32 * 64 - 1
            For k As Integer = 2048 To 2111
                data(p * 2112 + k) = &HFF
            Next
        Next
        Return data
    End Function

    <Fact>
    Public Sub Explore()
        Dim s As New Session
        File.WriteAllBytes(s.Buf("Buffer0.buf"), Image())
        For Each j As String In {"ProgramFlash", "ReadFlash", "EraseFlash", "BlankFlash", "AutoProgram", "VerifyFlash"}
            s.Run(j)
        Next
        Dim s2 As New Session
        File.WriteAllBytes(s2.Buf("Buffer0.buf"), Image())
        s2.Run("AutoProgram")
        File.AppendAllText("/tmp/explore2.log", s2.Log)
        File.WriteAllText("/tmp/explore.log", s.Log)
    End Sub
End Class
