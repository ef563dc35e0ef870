Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Text
Imports Security
Imports Security.com.security.arch

''' <summary>
''' Data access for the promotion master table. Reads are inline SQL run through SqlHelper, while
''' insert, update and delete go through stored procedures. Every method looks up the session's
''' "DBConnection" value and uses it as an AppSettings key to find the connection string.
''' </summary>
Public Class clsPromotionMasterHandler
    ''' <summary>
    ''' The shared constructor runs once, before the class is first used, and records the class name
    ''' with SecurityInfo. Several methods set the class name again next to their method name.
    ''' </summary>
    Shared Sub New()
        com.security.util.SecurityInfo.setClsName("clsPromotionMasterHandler")
    End Sub

    ''' <summary>
    ''' Returns every promotion column, with strSearch inserted verbatim between the FROM clause and
    ''' the ORDER BY. A non-empty strSearch must therefore be a complete clause that starts with a
    ''' space, e.g. " where active='Y'" gives "...from tbl_mst_promotion where active='Y' order by
    ''' prmt_code,prmt_desc ".
    ''' </summary>
    Public Function listDatawithsearch(ByVal strSearch As String) As DataSet
        Dim ds As DataSet
        Dim Sql As String
        com.security.util.SecurityInfo.setMethodName("listDatawithsearch")
        com.security.util.SecurityInfo.setClsName("clsPromotionMasterHandler")
        Dim objAuth As New AuthorizationManager()
        Try
            Sql = "select " & _
                    "prmt_code," & _
                    "prmt_desc," & _
                      "valid_from_dt," & _
                    "valid_to_dt," & _
                     "upd_by," & _
                     "upd_dt," & _
                    "active," & _
                      "created_by," & _
                    "created_dt " & _
                    "from tbl_mst_promotion"
            ' VB string equality treats Nothing as equal to "", so a null search also produces the
            ' unfiltered, ordered query.
            If strSearch = "" Then
                Sql = Sql + " order by prmt_code,prmt_desc "
            Else
                Sql = Sql + strSearch + " order by prmt_code,prmt_desc "
            End If
            ' The session holds a key name, not the connection string itself. If the session has
            ' no "DBConnection" entry, ToString fails inside the Try and goes through the catch
            ' handler below.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, Sql)
            Return ds
        Catch ex As Exception
            Dim fccxp As New fccException
            fccxp.ErrorNumber = ""
            Dim strMsg As String
            strMsg = " listdatawithsearch in clspromotionMaster in masterbusinessrules.vb"
            Call fccxp.GetErrorMessage(ex, strMsg)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Adds a promotion through spr_Insert_tbl_mst_promotion and returns True only when the
    ''' procedure reports at least one affected row. Neither prmt_code nor created_dt is sent from
    ''' here.
    ''' </summary>
    Public Function InsertData(ByVal objDClass As clsPromotionMaster) As Boolean
        ' In VB the declared bound is the last index, so this array holds seven parameters,
        ' indices 0 through 6.
        Dim paramList(6) As SqlParameter
        Dim objAuth As New AuthorizationManager()
        Try
            paramList(0) = New SqlParameter("@prmt_desc", objDClass.prmt_desc)
            paramList(1) = New SqlParameter("@valid_from_dt", objDClass.valid_from_dt)
            paramList(2) = New SqlParameter("@valid_to_dt", objDClass.valid_to_dt)
            paramList(3) = New SqlParameter("@upd_by", objDClass.upd_by)
            paramList(4) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            paramList(5) = New SqlParameter("@active", objDClass.active)
            paramList(6) = New SqlParameter("@created_by", objDClass.created_by)
            Dim intNum As Integer
            intNum = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_mst_promotion", paramList)
            If intNum > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Dim fccxp As New fccException
            fccxp.ErrorNumber = ""
            Dim strMsg As String
            strMsg = " InsertData in clsPromotionMaster in masterbusinessrules.vb"
            Call fccxp.GetErrorMessage(ex, strMsg)
            Throw ex
        End Try
    End Function

    Public Function UpdateData(ByVal objDClass As clsPromotionMaster) As Boolean
        Dim paramList(6) As SqlParameter
        Dim objAuth As New AuthorizationManager()
        Try
            paramList(0) = New SqlParameter("@prmt_desc", objDClass.prmt_desc)
            paramList(1) = New SqlParameter("@valid_from_dt", objDClass.valid_from_dt)
            paramList(2) = New SqlParameter("@valid_to_dt", objDClass.valid_to_dt)
            paramList(3) = New SqlParameter("@upd_by", objDClass.upd_by)
            paramList(4) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            paramList(5) = New SqlParameter("@active", objDClass.active)
            paramList(6) = New SqlParameter("@prmt_code", objDClass.prmt_code)

            Dim intNum As Integer
            intNum = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_promotion", paramList)
            If intNum > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Dim fccxp As New fccException
            fccxp.ErrorNumber = ""
            Dim strMsg As String
            strMsg = " UpdateData in clsPromotionMaster in masterbusinessrules.vb"
            Call fccxp.GetErrorMessage(ex, strMsg)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Only the key is sent. A False result means the procedure reported no affected rows.
    ''' </summary>
    Public Function DeleteData(ByVal objDClass As clsPromotionMaster) As Boolean
        Dim paramList(0) As SqlParameter
        Dim objAuth As New AuthorizationManager()
        Try
            paramList(0) = New SqlParameter("@prmt_code", objDClass.prmt_code)

            Dim intNum As Integer
            intNum = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Delete_tbl_mst_promotion", paramList)
            If intNum > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Dim fccxp As New fccException
            fccxp.ErrorNumber = ""
            Dim strMsg As String
            strMsg = " deleteData in clsPromotionMaster in masterbusinessrules.vb"
            Call fccxp.GetErrorMessage(ex, strMsg)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills objClassData from the row whose prmt_code matches, and returns True only if such a row
    ''' was read. Before being overwritten, the object's own date and active values act as extra
    ''' filters, so a row that exists but fails them leaves the object unchanged and returns False.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsPromotionMaster) As Boolean
        Dim rsData As SqlDataReader = Nothing
        Dim sQuery As New StringBuilder
        Dim strCode As String = objClassData.prmt_code
        Dim bResult As Boolean = False
        com.security.util.SecurityInfo.setMethodName("LoadData")
        com.security.util.SecurityInfo.setClsName("clsPromotionMasterHandler")
        Dim objAuth As New AuthorizationManager()
        Try
            sQuery.Append("SELECT prmt_code,prmt_desc,valid_from_dt,valid_to_dt,upd_by,upd_dt,active,created_by,created_dt FROM tbl_mst_promotion WHERE prmt_code = @prmt_code")
            ' CDate("12:00:00 AM") is a time-only literal, so it equals the default Date value
            ' (midnight on 1/1/0001). Here it marks an unset date, and an unset date adds no
            ' filter. Style 120 gives "yyyy-mm-dd hh:mi:ss" and varchar(10) cuts it to
            ' "yyyy-mm-dd", so the string comparison works by whole day and ignores time.
            If IsDate(objClassData.valid_from_dt) And objClassData.valid_from_dt <> CDate("12:00:00 AM") Then
                ' The row qualifies only if its validity started on or before the caller's
                ' from-date.
                sQuery.Append(" AND CONVERT(varchar(10), valid_from_dt, 120)<='" & objClassData.valid_from_dt.ToString("yyyy-MM-dd") & "'")
            End If
            ' This is the mirror of the from-date filter: the row's validity must end on or after
            ' the caller's to-date.
            If IsDate(objClassData.valid_to_dt) And objClassData.valid_to_dt <> CDate("12:00:00 AM") Then
                sQuery.Append(" AND CONVERT(varchar(10), valid_to_dt, 120)>='" & objClassData.valid_to_dt.ToString("yyyy-MM-dd") & "'")
            End If
            ' Only "Y", in either case and with surrounding spaces ignored, restricts the load to
            ' active rows. Any other value, including "N", adds no active filter, so inactive rows
            ' can still load.
            If UCase(Trim(objClassData.active)) = "Y" Then
                sQuery.Append(" AND active = 'Y'")
            End If
            Dim paramList(0) As SqlParameter
            ' The key goes in as a parameter while the date filters are embedded as formatted
            ' literals, so both kinds of condition sit in the same command text.
            paramList(0) = New SqlParameter("@prmt_code", strCode)
            rsData = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sQuery.ToString(), paramList)
            ' Only the first returned row is used.
            If rsData.Read() Then
                objClassData.prmt_code = rsData("prmt_code")
                objClassData.prmt_desc = rsData("prmt_desc")
                ' A NULL date is mapped back to the same midnight value used as the "unset" marker
                ' above, so callers can test for one value to spot a missing date.
                If rsData("valid_from_dt") IsNot System.DBNull.Value Then
                    objClassData.valid_from_dt = rsData("valid_from_dt")
                Else
                    objClassData.valid_from_dt = CDate("12:00:00 AM")
                End If
                If rsData("valid_to_dt") IsNot System.DBNull.Value Then
                    objClassData.valid_to_dt = rsData("valid_to_dt")
                Else
                    objClassData.valid_to_dt = CDate("12:00:00 AM")
                End If
                If rsData("upd_dt") IsNot System.DBNull.Value Then
                    objClassData.upd_dt = rsData("upd_dt")
                Else
                    objClassData.upd_dt = CDate("12:00:00 AM")
                End If

                ' These four columns are read without a DBNull check, so each must be non-null in
                ' the table for the assignment to succeed.
                objClassData.upd_by = rsData("upd_by")
                objClassData.active = rsData("active")
                objClassData.created_by = rsData("created_by")
                objClassData.created_dt = rsData("created_dt")
                bResult = True
            End If
            sQuery = Nothing
            Return bResult
        Catch ex As System.Exception
            Dim fccxp As New fccException
            fccxp.ErrorNumber = ""
            Dim strMsg As String
            strMsg = " loadData in clsPromotionMaster in masterbusinessrules.vb"
            Call fccxp.GetErrorMessage(ex, strMsg)
            Throw ex
        Finally
            ' The reader is closed in Finally, so it is released whether the load succeeds,
            ' matches nothing or throws.
            If rsData IsNot Nothing Then rsData.Close()
        End Try
    End Function



    ''' <summary>
    ''' Returns all promotions with every column, unfiltered and ordered by description rather than
    ''' by code.
    ''' </summary>
    Public Function listData() As DataSet
        Dim ds As DataSet
        Dim Sql As String
        com.security.util.SecurityInfo.setMethodName("listData")
        com.security.util.SecurityInfo.setClsName("clsPromotionMasterHandler")
        Dim objAuth As New AuthorizationManager()
        Try
            Sql = "select " & _
                    "prmt_code," & _
                    "prmt_desc," & _
                      "valid_from_dt," & _
                    "valid_to_dt," & _
                     "upd_by," & _
                     "upd_dt," & _
                    "active," & _
                      "created_by," & _
                    "created_dt " & _
                    "from tbl_mst_promotion order by prmt_desc"
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, Sql)
            Return ds
        Catch ex As Exception
            Dim fccxp As New fccException
            fccxp.ErrorNumber = ""
            Dim strMsg As String
            strMsg = " listData in clsPromotionMaster in masterbusinessrules.vb"
            Call fccxp.GetErrorMessage(ex, strMsg)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns code and description pairs for active promotions, for lists such as combo boxes.
    ''' This method and listTodaysPromotion have no Try block, so their errors reach the caller
    ''' without being passed to fccException.
    ''' </summary>
    Public Function listDataCombo(Optional ByVal flag As Boolean = False) As DataSet
        Dim ds As DataSet
        Dim Sql As String
        com.security.util.SecurityInfo.setMethodName("listDataCombo")
        com.security.util.SecurityInfo.setClsName("clsPromotionMasterHandler")
        Dim objAuth As New AuthorizationManager()
        Sql = "select " & _
                "prmt_code," & _
                "prmt_desc " & _
                "from " & _
                "tbl_mst_promotion where active = 'Y'"
        ' With flag set, the result is further limited to promotions whose validity covers the
        ' database server's current day. Both ends are inclusive and compared as yyyy-mm-dd
        ' strings.
        If flag = True Then
            Sql += " and convert(varchar(10),valid_to_dt,120) >= convert(varchar(10),getdate(),120)"
            Sql += " and convert(varchar(10),valid_from_dt,120) <= convert(varchar(10),getdate(),120)"
        End If
        ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, Sql)
        Return ds
    End Function

    ''' <summary>
    ''' Applies the same filters as listDataCombo(True): active, started on or before today and
    ''' ending on or after today by server date. It returns all columns instead of only code and
    ''' description.
    ''' </summary>
    Public Function listTodaysPromotion() As DataSet
        Dim ds As DataSet
        Dim Sql As String
        Sql = " SELECT prmt_code, prmt_desc, valid_from_dt, valid_to_dt, created_by, created_dt, upd_by, upd_dt, active "
        Sql += " FROM tbl_mst_promotion WHERE CONVERT(varchar(10), valid_from_dt, 120) <= CONVERT(varchar(10), GETDATE(), 120) AND "
        Sql += " CONVERT(varchar(10), valid_to_dt, 120) >= CONVERT(varchar(10), GETDATE(), 120) AND active='Y' "
        ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, Sql)
        Return ds
    End Function
End Class
