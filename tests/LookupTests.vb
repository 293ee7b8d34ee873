Imports WindowsApplication1

' The lookups that the name page rests on.
<Collection("directory")>
Public Class LookupTests
    <Fact>
    Public Sub UserExistsAnswersFromTheDirectory()
        ' Relies on Usuario2 existing in the directory that the fixture's script starts, and on
        ' nadie not existing there.
        Assert.True(UserClass.UserExists("Usuario2"))
        Assert.False(UserClass.UserExists("nadie"))
        ' A filter metacharacter is escaped, so "*" matches no one.
        Assert.False(UserClass.UserExists("*"))
    End Sub

    <Fact>
    Public Sub GetUserDirectoryEntryGivesTheUsersEntry()
        Dim entry = UserClass.getUserDirectoryEntry("Usuario2")
        Assert.Equal("CN=Usuario2", entry.Name)
        Assert.Equal("Usuario2", entry.Properties("sAMAccountName").Value)
        ' A missing user surfaces as an exception, not Nothing; ThrowsAny also accepts types
        ' derived from ArgumentOutOfRangeException.
        Assert.ThrowsAny(Of ArgumentOutOfRangeException)(Function() UserClass.getUserDirectoryEntry("nadie"))
    End Sub

    <Fact>
    Public Sub GetDirectoryEntryCarriesItsCredentials()
        Dim entry = UserClass.GetDirectoryEntry()
        Assert.Equal("galdadex.local\Usuario2", UserClass.GetUName(entry))
        Assert.Equal("Usuario2", UserClass.ExtractUserName(UserClass.GetUName(entry)))
        Assert.Equal("jdoe", UserClass.ExtractUserName("jdoe"))
    End Sub
End Class
