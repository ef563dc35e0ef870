Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
''' <summary>
''' Reads menus from tbl_umt_menu in three ways: one menu by id, all menus a user can reach through
''' role mappings, or all menus of a module. Connections come from the AppSettings key named in
''' session "DBConnection".
''' </summary>
Public Class clsMenuMasterHandler
    
    ''' <summary>
    ''' Unlike the module loader, this returns whether any row came back. The reader is opened
    ''' before the Try, so if the open fails it throws without reaching Close.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsMenuMaster) As Boolean
        Dim intId As Integer = objClassData.menu_id
        Dim strSQL As String
        Dim arParams(0) As SqlParameter
        Dim srdReader As SqlDataReader
        Dim blnFound As Boolean = False
        strSQL = "SELECT module_id,menu_id,menu_name,order_id" & _
                 " FROM tbl_umt_menu" & _
                 " WHERE menu_id = " & intId

        arParams(0) = New SqlParameter("@strSQL", strSQL)

        srdReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", arParams)

        Try
            ' Every row is copied in turn, so if several rows match, the last one's values remain.
            While srdReader.Read()
                blnFound = True
                objClassData.module_id = CType(srdReader("module_id"), Integer)
                objClassData.menu_id = CType(srdReader("menu_id"), Integer)
                objClassData.menu_name = CType(srdReader("menu_name"), String)
                objClassData.order_id = CType(srdReader("order_id"), Integer)

            End While
        Finally
            srdReader.Close()
        End Try

        Return blnFound

    End Function

    ''' <summary>
    ''' Walks user_role, then role_functionality, then functionality, then menu, so a menu appears
    ''' only when at least one of its functionalities is granted to a role the user holds. DISTINCT
    ''' collapses the repeats that several roles or functions would produce, and no ORDER BY is
    ''' applied.
    ''' </summary>
    Public Function listData(ByVal sUserCode As String) As DataSet
        Dim arParams(0) As SqlParameter
        Dim dtsData As DataSet
        Dim strQuery As String
        strQuery = " SELECT DISTINCT ME.module_id, ME.menu_id, ME.menu_name, ME.order_id "
        strQuery = strQuery & " FROM tbl_umt_user_role UR, tbl_umt_role_functionality RF, tbl_umt_functionality FUNC, tbl_umt_menu ME "
        strQuery = strQuery & " WHERE ME.menu_id=FUNC.menu_id AND FUNC.fn_id=RF.fn_id AND RF.role_id=UR.role_id AND UR.user_code=@user_code"
        ' A Nothing user code becomes an empty string, which matches only rows whose user_code is
        ' empty.
        arParams(0) = New SqlParameter("@user_code", If(sUserCode, ""))
        dtsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery, arParams)
        Return dtsData
    End Function
    Public Function listMenuforModule(ByVal sModuleID As String) As DataSet
        Dim arParams(0) As SqlParameter
        Dim dtsData As DataSet
        Dim strQuery As String

        strQuery = "SELECT module_id,menu_id,menu_name,order_id FROM tbl_umt_menu WHERE module_id=@module_id ORDER BY menu_name"
        arParams(0) = New SqlParameter("@module_id", If(sModuleID, ""))

        dtsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery, arParams)
        Return dtsData


    End Function

End Class
