Imports System.Configuration
Imports System.IO
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports Npgsql
Imports Xunit

' The tests share one database and one site, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Lets a test change the shared database directly to set up a case, outside the BLL classes; it
''' reads the same "CRM" connection string as CrmDatabase.Fill, so the test settings must supply it.
''' </summary>
Public Module TestDatabase
    ''' <summary>
    ''' Runs a statement on the CRM database of the site's settings.
    ''' </summary>
    Public Sub Execute(ByVal sSql As String)
        Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CRM").ConnectionString),
              command As New NpgsqlCommand(sSql, connection)
            ' The connection is opened here because, unlike NpgsqlDataAdapter.Fill in CrmDatabase,
            ' ExecuteNonQuery does not open a closed connection itself.
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub
End Module

Public Class DataTests

    <Fact>
    Public Sub ValidateUserMatchesNameAndPassword()
        Dim admin As UserProfileDto = New CrmBLL().ValidateUser("admin", "admin123")
        Assert.Equal("U001", admin.UserCode)
        Assert.Equal("Asha Rao", admin.UserRealName)
        Assert.Equal("H01", admin.DefaultHospital)
        ' The desk user's default_hospital comes back as "" whether it is stored empty or NULL,
        ' since ValidateUser calls ToString and DBNull.ToString gives "".
        Assert.Equal("", New CrmBLL().ValidateUser("desk", "desk123").DefaultHospital)
        ' An existing name with another user's password matches no row, so ValidateUser returns
        ' the UserProfileDto defaults.
        Assert.Equal("", New CrmBLL().ValidateUser("admin", "desk123").UserCode)
    End Sub

    <Fact>
    Public Sub GetUserGroupsGivesTheGroupOfEachHospital()
        Dim groups As DataTable = New UserProfileBLL().GetUserGroups("U001")
        Assert.Equal(1, groups.Rows.Count)
        ' Select filters in memory by the quoted aliases of GetUserGroups, which keep the
        ' upper-case names that PostgreSQL would otherwise fold to lower case.
        Assert.Equal("ADM", groups.Select("[MH_CODE]='H01'")(0)("GRP_KEY"))
        Assert.Equal(0, New UserProfileBLL().GetUserGroups("U002").Rows.Count)
    End Sub

    <Fact>
    Public Sub RetrieveReadsTheCentralFlag()
        ' The first row has the lowest mh_code; asserting false first shows that the later true
        ' comes from the update.
        Assert.False(New HospitalBLL().Retrieve(New Criteria)(0).CentralHospital)
        Execute("UPDATE hospital SET mh_central = true")
        Try
            Dim hospital As HospitalDto = New HospitalBLL().Retrieve(New Criteria)(0)
            Assert.Equal("H01", hospital.HospitalCode)
            Assert.True(hospital.CentralHospital)
        Finally
            ' Resets the flag to false, the value asserted above, so the tests that run after this
            ' one see the usual data.
            Execute("UPDATE hospital SET mh_central = false")
        End Try
    End Sub

    <Fact>
    Public Sub GetDecriptDataReadsWhatOpensslWrites()
        ' printf %s 'Zoë Müller' | openssl enc -aes-256-cbc -K <sha256 of the key> -iv <md5 of the key> -base64 -A
        Assert.Equal("Zoë Müller", New GenFunction().GetDecriptData("q9MeRNWv9+NYremgf5Y5oQ==", "handover-key"))
    End Sub

    <Fact>
    Public Sub AddToLogFileAppendsAnEntry()
        Dim logFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "ErrorLog.txt")
        Try
            ' Throwing gives the exception a stack trace that names this method, which the log
            ' check below looks for.
            Throw New InvalidOperationException("broken")
        Catch ex As Exception
            Call New GenFunction().AddToLogFile("Method : Test", ex, "first", "second")
        End Try
        ' The log is only appended to, so entries from earlier runs may remain and the checks use
        ' Contains.
        Dim log As String = File.ReadAllText(logFile)
        Assert.Contains("Method : Test", log)
        Assert.Contains("System.InvalidOperationException", log)
        Assert.Contains("AddToLogFileAppendsAnEntry", log)
        Assert.Contains("first second", log)
    End Sub

End Class
