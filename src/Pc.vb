' Exposes a COM-visible wrapper around one Library.Pc instance that is created with the object and
' shared by every call. Check resets that instance's XML source, runs the requirement checks and
' returns the result as XML. CheckAsync runs the same Check on a new thread, and the properties
' read version data from the same instance.
Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' These class, interface and events GUIDs fix the COM identity, so registered clients depend on
''' them staying the same.
''' </summary>
<ComClass(Pc.ClassId, Pc.InterfaceId, Pc.EventsId), ProgId("Miridor.Check")>
Public Class Pc

#Region " COM GUIDs "

    Public Const ClassId As String = "8470742a-94be-4279-97db-d1d1f580aa69"
    Public Const InterfaceId As String = "75f7f41f-8e19-4e70-9e7b-d2febb27f028"
    Public Const EventsId As String = "673ed1eb-0998-46dc-841f-63d9c5f24e4f"

#End Region

    Private myPc As New Library.Pc

    Public Function HelloWorldFromCom() As String
        Return "Hello World"
    End Function

    Public Function Check() As String
        ' A new check-request XmlSource, stamped with the exe version, replaces the previous one
        ' before each run.
        myPc.xmlSource = New Library.XmlSource(Library.XmlSourceType.CheckRequest, myPc.Miridor.ExeFileVersion)
        Dim s As String = String.Empty
        Try
            myPc.CheckRequirements()
            s = myPc.ToXml()
        Catch ex As Exception
            ' Failures come back as exception text instead of being thrown, so COM callers always
            ' receive a string.
            s = ex.ToString
        End Try
        Return s
    End Function

    Public Function CheckAsync() As Boolean
        Dim myReturn As Boolean = True
        Try
            ' Check takes no argument, and relaxed delegate conversion discards its returned XML,
            ' so True only means the thread started.
            Dim myThreadStart As New ParameterizedThreadStart(AddressOf Check)
            Dim myThread As New Thread(myThreadStart)
            myThread.Start()
        Catch ex As Exception
            myReturn = False
        End Try
        Return myReturn
    End Function

    Public ReadOnly Property ExeVersion As String
        Get
            Return myPc.Miridor.ExeFileVersion
        End Get
    End Property

    Public ReadOnly Property DbVersion As String
        Get
            Dim db As Library.DataBase
            Dim dbProfile As Common.Library.DbProfile = myPc.Miridor.DbProfiles.DefaultDbProfile
            ' Nothing when no server or database matches the default profile.
            Dim sqlServer As Library.SqlServer = myPc.SqlServers.Find(Function(s) s.Name = dbProfile.Server)
            db = sqlServer?.DataBases.Find(Function(d) d.Name = dbProfile.Database)
            Return db?.Version
        End Get
    End Property

    Public Function Update() As Boolean
        Return myPc.Miridor.Update
    End Function

    Public Sub Help(ByVal lg As String)
        Dim URL As String = "http://www.teamviewer.com/link/?url=<LINK_ID>&id=<ACCOUNT_ID>"
        Dim strHelpApplication As String
        ' Only "fr" and "nl", in any letter case, launch anything, and a Nothing lg throws on
        ' ToLower.
        Select Case lg.ToLower
            Case "fr", "nl"
                ' The file-name suffix keeps lg exactly as passed, so "FR" yields a name ending in
                ' _FR.exe.
                strHelpApplication = String.Format("{0}\Contoso\Miridor\TeamViewer\TeamViewerQS_{1}.exe", Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), lg)
                If IO.File.Exists(strHelpApplication) Then
                    Process.Start(strHelpApplication)
                End If
        End Select
    End Sub

End Class
