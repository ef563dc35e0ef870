' Lists symptom and fault group entries by passing a group code definition, a group code and a
' description to spr_List_ser_symp_fault_search, then returns the filled DataSet. Failures are
' logged through fccException and rethrown.
Imports System.Data.SqlClient
Imports RenleTec.fccException
Imports RenleTec.ZENVATRA_Constants
Imports System.web
Public Class clsSerSympFaultSearchHandler

    Public Function ListData(ByVal strGpCodeDef As String, ByVal strGpCode As String, ByVal strGpDesc As String) As DataSet

        '	----------------------------------------------------------------------------------------------------
        '					List the values in the tbl_ser_symp, tbl_ser_fault
        '   --------------------------------------------------------------------------------------------------

        Try
            ' All three values are sent even when empty, so the stored procedure decides how blank
            ' filters are handled. The array bound of 2 gives three slots.
            Dim SqlParams(2) As SqlParameter
            SqlParams(0) = New SqlParameter("@gp_code_def", strGpCodeDef)
            SqlParams(1) = New SqlParameter("@gp_code", strGpCode)
            SqlParams(2) = New SqlParameter("@gp_desc", strGpDesc)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_List_ser_symp_fault_search", SqlParams)

            Return ds
        Catch objException As Exception

            Dim objAppExp As New fccException

            Dim strLog As String = " Listing data for Symptom & Fault inquiry "
            objAppExp.GetErrorMessage(objException, strLog)
            Throw objException
        End Try
    End Function
End Class
