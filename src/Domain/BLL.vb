Imports System.Configuration
Imports Cylaza.Sysatro.CAS.Core
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Domain
''' <summary>
''' Reads the CRM database that the "CRM" connection string names.
''' </summary>
Friend Module CrmDatabase
    ''' <summary>
    ''' Runs sSql with values() as its parameters @p0, @p1, ... and returns the rows it selects.
    ''' </summary>
    Friend Function Fill(ByVal sSql As String, ByVal ParamArray values() As Object) As DataTable
        Dim table As New DataTable
        Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CRM").ConnectionString),
              command As New NpgsqlCommand(sSql, connection),
              adapter As New NpgsqlDataAdapter(command)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("p" & i, values(i))
            Next
            adapter.Fill(table)
        End Using
        Return table
    End Function
End Module

Public Class HospitalBLL
    ''' <summary>
    ''' Every hospital, ordered by code.
    ''' </summary>
    Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
        Dim hospitals As New List(Of HospitalDto)
        For Each row As DataRow In Fill("SELECT mh_code, mh_central FROM hospital ORDER BY mh_code").Rows
            hospitals.Add(New HospitalDto With {.HospitalCode = row("mh_code"), .CentralHospital = row("mh_central")})
        Next
        Return hospitals
    End Function
End Class

Public Class UserProfileBLL
    ''' <summary>
    ''' The user's group in each hospital, in the columns MH_CODE and GRP_KEY.
    ''' </summary>
    Public Function GetUserGroups(ByVal sUserCode As String) As DataTable
        Return Fill("SELECT mh_code AS ""MH_CODE"", grp_key AS ""GRP_KEY"" FROM user_group WHERE usr_code = @p0 ORDER BY mh_code", sUserCode)
    End Function
End Class

Public Class CrmBLL
    ''' <summary>
    ''' The user with this name and password, or an empty UserProfileDto when there is none.
    ''' </summary>
    Public Function ValidateUser(ByVal sUserName As String, ByVal sPassword As String) As UserProfileDto
        Dim User As New UserProfileDto
        Dim table As DataTable = Fill("SELECT * FROM app_user WHERE usr_name = @p0 AND usr_password = @p1", sUserName, sPassword)
        If table.Rows.Count > 0 Then
            Dim row As DataRow = table.Rows(0)
            User.UserCode = row("usr_code").ToString()
            User.UserName = row("usr_name").ToString()
            User.UserDesignation = row("usr_designation").ToString()
            User.UserPassword = row("usr_password").ToString()
            User.UserRealName = row("usr_real_name").ToString()
            User.DoctorCode = row("doc_code").ToString()
            User.GroupCode = row("grp_key").ToString()
            User.DefaultHospital = row("default_hospital").ToString()
            User.DefaultModule = row("default_module").ToString()
        End If
        Return User
    End Function
End Class
End Namespace
