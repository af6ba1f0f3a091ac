Imports GALNEVIA

Public Class FormAppTests
    <Fact>
    Public Sub StartConnectsToTheProgrammer()
        Dim f As FormApp = Base.StartApp()
        Assert.Contains("F50D1G41SIM", f.txtDevice.Text)
        Assert.Contains("找到编程器", f.txtInfo.Text)
        Assert.Contains("找到适配器1", f.txtInfo.Text)
        Assert.Contains("找到适配器2", f.txtInfo.Text)
        f.Close()
    End Sub
End Class
