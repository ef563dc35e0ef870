Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Web
''' <summary>
''' Grants functionalities to roles and lists, for one role, which functionalities are granted and
''' which are not, optionally limited to one module.
''' </summary>
Public Class clsRoleFunctionalityMappingHandler

    Public Function Insert(ByVal sRoleID As Integer, ByVal sModuleID As Integer, ByVal sFunctionalityID As String, ByVal sUpdatedBy As String)
        Dim arParams(4) As SqlParameter
        Try
            arParams(0) = New SqlParameter("@RoleID", sRoleID)
            arParams(1) = New SqlParameter("@Module_ID", sModuleID)
            arParams(2) = New SqlParameter("@Fn_ID", sFunctionalityID)
            arParams(3) = New SqlParameter("@created_by", sUpdatedBy)
            arParams(4) = New SqlParameter("@upd_by", sUpdatedBy)

            Return SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_umt_role_functionality", arParams)

        Catch Ex As Exception
            Dim BizExp As New fccException
            Dim strProc As String
            strProc = "Insert"
            BizExp.GetErrorMessage(Ex, strProc)
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader that the caller must close. The Integer role id is concatenated
    ''' directly, while the module filter is added as a parameter only when sModule is non-empty.
    ''' </summary>
    Public Function listAssignedFunctionality(ByVal sRoleID As Integer, Optional ByVal sModule As String = "") As SqlDataReader
        Dim arParams As New List(Of SqlParameter)
        Dim srdReader As SqlDataReader
        Dim strQuery As String
        strQuery = " SELECT URF.role_id, URF.fn_id, UF.fn_name,UF.menu_id, ME.menu_name "
        strQuery = strQuery & " FROM tbl_umt_role_functionality URF, tbl_umt_Functionality UF, tbl_umt_menu ME "
        strQuery = strQuery & " WHERE UF.fn_id=URF.fn_id AND ME.menu_id=UF.menu_id AND URF.role_id=" & sRoleID
        ' In VB a Nothing string compares equal to "", so Nothing also skips the filter; with
        ' sRoleID 3 and no module, the query ends "URF.role_id=3 order by UF.menu_id,UF.fn_name".
        If sModule <> "" Then
            strQuery = strQuery & " AND UF.module_id=@module_id"
            arParams.Add(New SqlParameter("@module_id", sModule))
        End If
        strQuery = strQuery & " order by UF.menu_id,UF.fn_name"
        srdReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery, arParams.ToArray())
        Return srdReader
    End Function
    ''' <summary>
    ''' Lists functionalities that have no mapping row for this role, joined to their menu names,
    ''' with the same optional module filter and menu-then-name order as listAssignedFunctionality.
    ''' </summary>
    Public Function listUnAssignedFunctionality(ByVal sRoleID As Integer, Optional ByVal sModule As String = "") As SqlDataReader
        Dim arParams As New List(Of SqlParameter)
        Dim srdReader As SqlDataReader
        Dim strQuery As String

        strQuery = " SELECT FN.fn_id, FN.fn_name,FN.menu_id,ME.menu_name FROM tbl_umt_functionality FN, tbl_umt_menu ME "
        strQuery = strQuery & " WHERE FN.fn_id NOT IN ( SELECT fn_id FROM tbl_umt_role_functionality WHERE role_id=" & sRoleID & ") AND ME.menu_id=FN.menu_id "
        If sModule <> "" Then
            strQuery = strQuery & " AND FN.module_id=@module_id"
            arParams.Add(New SqlParameter("@module_id", sModule))
        End If
        strQuery = strQuery & " order by FN.menu_id, FN.fn_name"
        srdReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery, arParams.ToArray())
        Return srdReader
    End Function


End Class
