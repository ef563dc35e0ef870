Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System
Imports Security.com.security.arch
Imports Security.com.security.util
Imports System.Web
Imports System.Configuration

''' <summary>
''' Lists rows of tbl_gen_category as pairs of cat_code and "code : description": all rows, a set of
''' codes the caller gives, or the rows allowed for a user type.
''' </summary>
Public Class clsGenCategoryHandler
    Private categorySecurity As String

    Public Sub New(ByVal categories As String)
        categorySecurity = categories
        SecurityInfo.setClsName("clsGenCategoryHandler")
    End Sub

    ''' <summary>
    ''' The shared constructor runs once, before the type is first used. The instance constructor
    ''' and each listing method set the same class name again, so SecurityInfo holds this name
    ''' whichever of them ran last.
    ''' </summary>
    Shared Sub New()
        SecurityInfo.setClsName("clsGenCategoryHandler")
    End Sub

    Public Function listData() As DataSet
        '------------------------------------------------------------------------
        ' Purpose           :   It retrieves all of the records from the table that matches 
        '                       the search criteria.
        ' Return value      :   A reference to dataset containing the result
        ' Date handled      :   7/13/05
        ' History           :   
        '------------------------------------------------------------------------
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsGenCategoryHandler")
        Dim clsAuth As AuthorizationManager = New AuthorizationManager
        Try
            Dim ds As DataSet
            Dim strSQL As String
            ' cat_desc joins the code, a colon and the description. For example, code F with
            ' description Food gives "F : Food".
            strSQL = "select cat_code,(cat_code + ' : ' + cat_desc) as cat_desc from tbl_gen_category"

            ' The session value DBConnection is the key of an appSettings entry, and that entry
            ' holds the connection string. If the session value is missing, ToString throws, and
            ' the Catch logs and rethrows the error.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get( _
                                    HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds
        Catch exp As Exception
            ' Each error is logged through fccException with a context label and then rethrown to
            ' the caller.
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Listing Category ")
            Throw exp
        End Try
    End Function
    Public Function listDataByCategory(ByVal cat_code As String) As DataSet
        '------------------------------------------------------------------------
        ' Purpose           :   It retrieves all of the records from the table that matches 
        '                       the search criteria.
        ' Return value      :   A reference to dataset containing the result
        ' Date handled      :   7/13/05
        ' History           :   
        '------------------------------------------------------------------------
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsGenCategoryHandler")
        Dim clsAuth As AuthorizationManager = New AuthorizationManager
        Try
            Dim ds As DataSet
            Dim strSQL As String
            strSQL = "select cat_code,(cat_code + ' : ' + cat_desc) as cat_desc from tbl_gen_category"
            ' cat_code goes into the IN list as given, so the caller passes a comma-separated list
            ' of quoted codes. For example, 'A','B' gives where cat_code in ('A','B').
            strSQL = strSQL + " where cat_code in (" & cat_code & ") "

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get( _
                                    HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Listing Category ")
            Throw exp
        End Try
    End Function
    Public Function listPermittedCategories(ByVal userCode As String, ByVal userRole As String, ByVal userType As String) As DataSet
        Dim ds As New DataSet
        Dim arr As String
        Try
            Dim clsCategoryMasterDataHandlerObj As clsCategoryMasterHandler = New clsCategoryMasterHandler
            ' arr holds the codes allowed for this user type, each one wrapped in single quotes,
            ' which is the form the search below looks for.
            arr = clsCategoryMasterDataHandlerObj.getCategoryConstraintsCond(userType)

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_Categories")

            Dim i As Integer = 0
            ' Delete only marks a row as Deleted and leaves it in Rows, so the loop index stays
            ' valid; deleted rows are hidden from default views. A row is kept when its code in
            ' quotes occurs in arr. For example, code F with arr 'F','G' is kept, and code H is
            ' marked deleted.
            For i = 0 To ds.Tables(0).Rows.Count - 1

                If arr.IndexOf("'" & ds.Tables(0).Rows(i)("cat_code") & "'") = -1 Then
                    ds.Tables(0).Rows(i).Delete()
                End If
            Next
            Return ds
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Listing Category ")
            Throw exp
        End Try
    End Function


End Class
