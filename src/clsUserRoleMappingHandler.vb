Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
''' <summary>
''' Assigns roles to users and lists, for one user code, the roles held and the roles not held;
''' every query takes user_code as a parameter.
''' </summary>
Public Class clsUserRoleMappingHandler

    ''' <summary>
    ''' The method declares no return type, so the row count from spr_Insert_tbl_umt_user_role comes
    ''' back as Object. The role id arrives as a string, and sUpdatedBy fills both audit parameters.
    ''' </summary>
    Public Function Insert(ByVal sUserCode As String, ByVal sRoleID As String, ByVal sUpdatedBy As String)
        Dim arParams(3) As SqlParameter
        Try
            arParams(0) = New SqlParameter("@UserCode", sUserCode)
            arParams(1) = New SqlParameter("@RoleID", sRoleID)
            arParams(2) = New SqlParameter("@created_by", sUpdatedBy)
            arParams(3) = New SqlParameter("@upd_by", sUpdatedBy)

            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_umt_user_role", arParams)

        Catch Ex As Exception
            Dim BizExp As New fccException
            Dim strProc As String
            strProc = "Insert"
            BizExp.GetErrorMessage(Ex, strProc)
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Joins user_role to role so each assigned role comes with its name, sorted by name; the
    ''' returned reader stays open for the caller to close.
    ''' </summary>
    Public Function listAssignedRoles(ByVal sUserCode As String) As SqlDataReader
        Dim arParams(0) As SqlParameter
        Dim srdReader As SqlDataReader
        Dim strQuery As String
        strQuery = " SELECT UUR.user_code,UUR.role_id, UR.role_name  "
        strQuery = strQuery & " FROM tbl_umt_user_role UUR, tbl_umt_role UR "
        strQuery = strQuery & " WHERE UR.role_id=UUR.role_id and UUR.user_code=@user_code order by role_name"
        arParams(0) = New SqlParameter("@user_code", If(sUserCode, ""))
        srdReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery, arParams)
        Return srdReader
    End Function
    ''' <summary>
    ''' Picks roles with no user_role row for this user. A Nothing code becomes "", so the method
    ''' then returns every role not mapped to an empty user code.
    ''' </summary>
    Public Function listUnAssignedRoles(ByVal sUserCode As String) As SqlDataReader
        Dim arParams(0) As SqlParameter
        Dim srdReader As SqlDataReader
        Dim strQuery As String

        strQuery = " SELECT role_id, role_name FROM tbl_umt_role "
        strQuery = strQuery & " WHERE role_id NOT IN ( SELECT role_id FROM tbl_umt_user_role WHERE user_code=@user_code) order by role_name"
        arParams(0) = New SqlParameter("@user_code", If(sUserCode, ""))
        srdReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery, arParams)
        Return srdReader
    End Function


End Class
