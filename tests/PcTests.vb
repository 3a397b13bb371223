' Calls Miridor.Check as a COM client does, on the stand-in install of stubs/install.
Public Class PcTests

    Private Const Folder As String = "/Contoso/Miridor/"
    ''' <summary>
    ''' Late-bound COM object, created for each test instance; member calls are resolved at run time
    ''' by name.
    ''' </summary>
    Private ReadOnly checkComponent As Object = CreateObject("Miridor.Check")

    Shared Sub New()
        ' Mono reads no App.config for My.Settings under the test runner.
        Dim settings As Object = Type.GetType("Miridor.Check.Com.My.MySettings, MiridorCheckCom").GetProperty("Default").GetValue(Nothing)
        ' The shared constructor runs once before any test, so every DataBase connection in the
        ' component goes through the SQLite provider.
        settings("DbProvider") = "Mono.Data.Sqlite"
    End Sub

    <Fact>
    Public Sub HelloWorldFromComGreets()
        Assert.Equal("Hello World", checkComponent.HelloWorldFromCom())
    End Sub

    <Fact>
    Public Sub CheckReportsTheSourceAndEachDatabaseVersion()
        Dim report As XElement = XElement.Parse(checkComponent.Check())
        ' The version is expected to equal the file version of the installed executable, 2.3.0.0.
        Assert.Equal("CheckRequest 2.3.0.0", report.<XmlSource>.@Type & " " & report.<XmlSource>.@Version)
        ' Sequence equality checks order as well, so servers and their databases must come out in
        ' the profile file's order.
        Assert.Equal({Folder & "Main.db Main 5.1", Folder & "Archive.db Archive 4.0"},
                     From server In report.<SqlServer>, database In server.<DataBase> Select server.@Name & " " & database.@Name & " " & database.@Version)
    End Sub

    <Fact>
    Public Sub CheckReturnsTheErrorWhenADatabaseCannotBeRead()
        ' With the file moved away, the database cannot be read, and the returned error text is
        ' expected to name the DbVersion table.
        IO.File.Move(Folder & "Archive.db", Folder & "Archive.saved")
        Try
            Assert.Contains("DbVersion", checkComponent.Check())
        Finally
            ' Opening a missing SQLite path can leave a new empty file behind, so that file is
            ' deleted before the saved one is moved back.
            IO.File.Delete(Folder & "Archive.db")
            IO.File.Move(Folder & "Archive.saved", Folder & "Archive.db")
        End Try
    End Sub

    <Fact>
    Public Sub CheckAsyncStarts()
        Assert.True(checkComponent.CheckAsync())
    End Sub

    <Fact>
    Public Sub ExeVersionIsTheFileVersionOfMiridor()
        Assert.Equal("2.3.0.0", checkComponent.ExeVersion)
    End Sub

    <Fact>
    Public Sub DbVersionIsTheVersionOfTheDefaultProfile()
        Assert.Equal("5.1", checkComponent.DbVersion)
        Dim profiles As String = IO.File.ReadAllText(Folder & "DbProfiles.xml")
        ' Only a "Main" directly followed by "/" is replaced, which renames the profile and leaves
        ' the Default attribute alone. No profile then matches the default, so DbVersion becomes
        ' Nothing.
        IO.File.WriteAllText(Folder & "DbProfiles.xml", profiles.Replace("""Main""/", """New""/"))
        Try
            Assert.Null(checkComponent.DbVersion)
        Finally
            ' Restores the original file so other tests still see Main as the default.
            IO.File.WriteAllText(Folder & "DbProfiles.xml", profiles)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateRunsTheUpdater()
        ' The marker is removed first, so finding it afterwards proves that the updater ran.
        IO.File.Delete(Folder & "Update.started")
        Assert.True(checkComponent.Update())
        Assert.True(IO.File.Exists(Folder & "Update.started"))
    End Sub

    <Fact>
    Public Sub HelpStartsTheTeamViewerOfTheLanguage()
        IO.File.Delete(Folder & "TeamViewer/TeamViewerQS_nl.started")
        checkComponent.Help("nl")
        ' Help returns without waiting for the started program, so the test polls for its marker
        ' file for up to ten seconds; SpinUntil returns False on timeout.
        Assert.True(Threading.SpinWait.SpinUntil(Function() IO.File.Exists(Folder & "TeamViewer/TeamViewerQS_nl.started"), 10000))
    End Sub

End Class
