Namespace Global.Miridor.Common.Library

    Public Class Miridor

        ''' <summary>
        ''' Install folder under the 32-bit Program Files directory; every path in this class is
        ''' built by appending a backslash and a file name to it.
        ''' </summary>
        Private ReadOnly folder As String = String.Format("{0}\Contoso\Miridor", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86))

        Public ReadOnly Property ExeFileVersion As String
            Get
                ' Reads the version from the executable on every access, so nothing is cached and
                ' a replaced file is seen at once.
                Return FileVersionInfo.GetVersionInfo(folder & "\Miridor.exe").FileVersion
            End Get
        End Property

        Public ReadOnly Property DbProfiles As DbProfiles
            Get
                ' The file is reread and reparsed on each access, so edits to the XML show up on
                ' the next read.
                Return New DbProfiles(XElement.Parse(IO.File.ReadAllText(folder & "\DbProfiles.xml")))
            End Get
        End Property

        Public Function Update() As Boolean
            Try
                ' Blocks until the updater exits, and treats only exit code 0 as success; any
                ' exception, such as a missing updater, becomes False instead of being thrown.
                Dim updater As Process = Process.Start(folder & "\Update.exe")
                updater.WaitForExit()
                Return updater.ExitCode = 0
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

    Public Class DbProfiles
        Inherits List(Of DbProfile)

        Public ReadOnly DefaultDbProfile As DbProfile

        Public Sub New(profiles As XElement)
            ' Only direct DbProfile children of the root are read; a missing attribute leaves that
            ' property Nothing.
            For Each profile As XElement In profiles.<DbProfile>
                Add(New DbProfile With {.Name = profile.@Name, .Server = profile.@Server, .Database = profile.@Database})
            Next
            ' Find gives the first profile whose Name equals the root's Default attribute, or
            ' Nothing when none does; with Default="Main" and profiles Main and Archive, Main is
            ' chosen.
            DefaultDbProfile = Find(Function(p) p.Name = profiles.@Default)
        End Sub

    End Class

    Public Class DbProfile
        Public Property Name As String
        Public Property Server As String
        Public Property Database As String
    End Class

End Namespace
