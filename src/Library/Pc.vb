Namespace Global.Miridor.Check.Library

    Public Enum XmlSourceType
        CheckRequest
    End Enum

    Public Class XmlSource
        Public ReadOnly Type As XmlSourceType
        Public ReadOnly Version As String

        Public Sub New(type As XmlSourceType, version As String)
            Me.Type = type
            Me.Version = version
        End Sub
    End Class

    Public Class Pc

        ''' <summary>
        ''' Must be set before ToXml is called, because ToXml reads its Type and Version.
        ''' </summary>
        Public Property xmlSource As XmlSource
        Public ReadOnly Property Miridor As New Common.Library.Miridor
        Private mySqlServers As List(Of SqlServer)

        Public ReadOnly Property SqlServers As List(Of SqlServer)
            Get
                ' The first read runs CheckRequirements, which opens every database. Later reads
                ' reuse that list until CheckRequirements is called again.
                If mySqlServers Is Nothing Then CheckRequirements()
                Return mySqlServers
            End Get
        End Property

        Public Sub CheckRequirements()
            ' Groups profiles by server. Profiles (S1, Main), (S1, Archive) and (S2, Log) give S1
            ' with Main and Archive, and S2 with Log, in order of first appearance. Each DataBase
            ' connects while it is built, so one unreadable database makes this throw before
            ' mySqlServers is assigned.
            mySqlServers = (From dbProfile In Miridor.DbProfiles
                            Group New DataBase(dbProfile.Server, dbProfile.Database) By dbProfile.Server Into DataBases = Group
                            Select New SqlServer With {.Name = Server, .DataBases = DataBases.ToList}).ToList
        End Sub

        Public Function ToXml() As String
            ' The Type attribute holds the enum member's name, for example CheckRequest. Reading
            ' SqlServers here can trigger the database checks if they have not run yet.
            Return <Pc Name=<%= Environment.MachineName %> OsVersion=<%= Environment.OSVersion.VersionString %>>
                <XmlSource Type=<%= xmlSource.Type %> Version=<%= xmlSource.Version %>/>
                <%= From server In SqlServers Select
                    <SqlServer Name=<%= server.Name %>>
                        <%= From db In server.DataBases Select <DataBase Name=<%= db.Name %> Version=<%= db.Version %>/> %>
                    </SqlServer> %>
            </Pc>.ToString
        End Function

    End Class

    Public Class SqlServer
        Public Property Name As String
        Public Property DataBases As List(Of DataBase)
    End Class

    Public Class DataBase
        Public ReadOnly Name As String
        Public ReadOnly Version As String

        Public Sub New(server As String, name As String)
            Me.Name = name
            ' The provider is looked up by the name kept in application settings, so the same code
            ' runs on any registered ADO.NET provider. Using disposes the connection even when
            ' Open or the query throws.
            Using connection As DbConnection = DbProviderFactories.GetFactory(Com.My.Settings.DbProvider).CreateConnection()
                connection.ConnectionString = String.Format("Data Source={0};Initial Catalog={1};Integrated Security=True", server, name)
                connection.Open()
                Dim command As DbCommand = connection.CreateCommand()
                command.CommandText = "SELECT Version FROM DbVersion"
                ' ExecuteScalar returns the first column of the first row, and the version is
                ' stored as its text.
                Version = command.ExecuteScalar().ToString
            End Using
        End Sub
    End Class

End Namespace
