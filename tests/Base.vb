Imports UP2013Module.ModuleDLL

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh copy of the sample base folder for each test, made the programmer's base.
''' </summary>
Friend Class Base
    Public Shared Function Fresh(Optional ByVal edit As Func(Of String, String) = Nothing) As String
        Dim src As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "base")
        Dim dst As String = Path.Combine(Path.GetTempPath(), "galnevia-" & Guid.NewGuid.ToString("N"))
        For Each d As String In Directory.GetDirectories(src, "*", SearchOption.AllDirectories)
            Directory.CreateDirectory(d.Replace(src, dst))
        Next
        For Each f As String In Directory.GetFiles(src, "*", SearchOption.AllDirectories)
            File.Copy(f, f.Replace(src, dst))
        Next
        If edit IsNot Nothing Then
            Dim g As String = Path.Combine(dst, "DAT", "G0.DAT")
            File.WriteAllText(g, edit(File.ReadAllText(g)))
        End If
        Environment.SetEnvironmentVariable("GCBASEPATH", dst)
        Return dst
    End Function

    ''' <summary>Pumps the window messages until done() or the time is up.</summary>
    Public Shared Function WaitFor(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 60) As Boolean
        Dim t As DateTime = DateTime.Now.AddSeconds(seconds)
        While DateTime.Now < t
            Application.DoEvents()
            If done() Then Return True
            Threading.Thread.Sleep(20)
        End While
        Return done()
    End Function

    ''' <summary>Once a window of type T is shown (a dialog that blocks the caller), acts on it.</summary>
    Public Shared Sub OnDialog(Of T As Form)(ByVal act As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim d As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible)
                                   If d Is Nothing Then Return
                                   timer.Stop()
                                   act(d)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Starts the main window as the program does and waits for the connect.</summary>
    Public Shared Function StartApp() As GALNEVIA.FormApp
        Fresh()
        Dim f As New GALNEVIA.FormApp
        f.Show()
        Assert.True(WaitFor(Function() f.txtInfo.Text.Contains("准备就绪")), f.txtInfo.Text)
        Return f
    End Function
End Class
