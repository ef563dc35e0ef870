' Inserts rows into tbl_mst_args_user and reads every row back, both through SqlHelper. Both
' methods get their connection string the same way: the session's DBConnection value is the key
' into appSettings. That session entry must therefore be set before either call; if it is missing,
' ToString on Nothing throws a NullReferenceException. Any failure goes to
' fccException.GetErrorMessage and is then thrown again to the caller.
Imports Microsoft.VisualBasic
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web
Public Class clsCommission
    Public Function InsertArgsDetailsForUsers(ByVal sahliCode As String, ByVal bounce As String, ByVal args As String, ByVal manual As String, ByVal reason As String)
        Dim strSQL As String
        Try

            strSQL = "INSERT INTO tbl_mst_args_user (sahli_code,bounce,args,manual,reason) VALUES ("
            strSQL = strSQL & "@sahli_code,@bounce,@args,@manual,@reason)"
            ' If(x, "") replaces any Nothing argument with an empty string, so a null input is
            ' written as an empty string.
            Dim sqlParams() As SqlParameter = { _
                New SqlParameter("@sahli_code", If(sahliCode, "")), _
                New SqlParameter("@bounce", If(bounce, "")), _
                New SqlParameter("@args", If(args, "")), _
                New SqlParameter("@manual", If(manual, "")), _
                New SqlParameter("@reason", If(reason, ""))}
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, sqlParams)
        Catch Ex As Exception
            Dim objfccError As New fccException
            Dim fName As String = "InsertData"
            objfccError.GetErrorMessage(Ex, fName)
            Throw Ex
        End Try
    End Function

    Public Function GetArgsDetailsForUsers() As DataSet
        Dim strSQL As String
        Dim objDS As DataSet
        Try
            ' cs is read here but is not one of the columns the insert above supplies.
            strSQL = "SELECT sahli_code,bounce,cs,args,manual,reason FROM tbl_mst_args_user"

            objDS = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return objDS
        Catch Ex As Exception
            Dim objfccError As New fccException
            Dim fName As String = "InsertData"
            objfccError.GetErrorMessage(Ex, fName)
            Throw Ex
        End Try

    End Function
End Class
