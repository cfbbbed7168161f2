Imports Xunit

Public Class CommonLibTests
    ' The admin login compares the stored hash with CShared.MD5 of id + salt + password.
    <Fact>
    Public Sub MD5GivesLowercaseHexOfTheText()
        Assert.Equal("0cc175b9c0f1b6a831c399e269772661", CommonLib.CShared.MD5("a"))
    End Sub
End Class
