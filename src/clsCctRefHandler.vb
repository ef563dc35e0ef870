' Maintains the data behind tbl_ser_cct_ref through three stored procedures and logs rejected
' upload rows to a CSV file. InsertData adds one row from a clsCctRef, DeletePreviousData runs
' spr_BackUp_tbl_ser_cct_ref, and RestorePreviousDate runs spr_Restore_tbl_ser_cct_ref; each of
' these reports True when the affected-row count is nonzero. writeErrorFile appends one row of a
' DataSet, prefixed by a timestamp, to CCTUploadError.csv in the folder named by the CCTFilePath
' setting. Database calls resolve their connection string through the session's DBConnection key,
' and every method hands failures to fccException before rethrowing.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.IO

Public Class clsCctRefHandler
#Region " Insert Method "
    Public Function InsertData(ByVal objDClass As clsCctRef) As Boolean
        Try
            ' A bound of 7 gives eight input parameters, indices 0 to 7.
            Dim prmJobtype(7) As SqlParameter
            prmJobtype(0) = New SqlParameter("@model_code", objDClass.model_code)
            prmJobtype(1) = New SqlParameter("@cct_ref", objDClass.cct_ref)
            prmJobtype(2) = New SqlParameter("@stk_code", objDClass.stk_code)
            prmJobtype(3) = New SqlParameter("@repair_module", objDClass.repair_module)
            prmJobtype(4) = New SqlParameter("@ser_code", objDClass.ser_code)
            prmJobtype(5) = New SqlParameter("@ser_level", objDClass.ser_level)
            prmJobtype(6) = New SqlParameter("@cct_desc", objDClass.cct_desc)
            prmJobtype(7) = New SqlParameter("@created_by", objDClass.created_by)

            Dim intRes As Integer

            ' The count is whatever ExecuteNonQuery reports for the procedure. A procedure running
            ' with SET NOCOUNT ON reports -1, which still takes the True branch, so False means
            ' exactly zero rows were reported.
            intRes = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, _
                "spr_Insert_tbl_ser_cct_ref", prmJobtype)
            If intRes = 0 Then
                Return False
            Else
                Return True
            End If

        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "in Insert Data() of clsCctRefHandler ")
            Throw exp
        End Try
    End Function
#End Region
#Region " Backup Previous Method "
    ''' <summary>
    ''' Despite its name, this method only runs spr_BackUp_tbl_ser_cct_ref with no parameters, and
    ''' what that procedure removes or copies is decided there. The result follows the same
    ''' nonzero-count rule as InsertData.
    ''' </summary>
    Public Function DeletePreviousData() As Boolean
        Try
            Dim intRes As Integer
            intRes = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_BackUp_tbl_ser_cct_ref")

            If intRes = 0 Then
                Return False
            Else
                Return True
            End If

        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "in DeletePreviousData() of clsCctRefHandler")
            Throw exp
        End Try
    End Function
#End Region

#Region " Restore Previous data Method "
    ''' <summary>
    ''' Runs spr_Restore_tbl_ser_cct_ref with no parameters; the result follows the same
    ''' nonzero-count rule as InsertData.
    ''' </summary>
    Public Function RestorePreviousDate() As Boolean
        Try
            Dim intRes As Integer
            intRes = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Restore_tbl_ser_cct_ref")

            If intRes = 0 Then
                Return False
            Else
                Return True
            End If

        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "in RestorePreviousDate() of clsCctRefHandler")
            Throw exp
        End Try
    End Function
#End Region
#Region " WriteErrorfile() "
    ''' <summary>
    ''' Appends exactly one line per call, for row ierrorRow of the first table. An index outside
    ''' the table throws before anything is written, and the file opened just before that point is
    ''' still closed in Finally.
    ''' </summary>
    Public Function writeErrorFile(ByVal dsCCT As DataSet, ByVal ierrorRow As Integer)
        Dim fsin As TextWriter
        Try
            Dim path As String
            Dim cct_ref As String
            Dim model_code As String
            Dim stk_code As String
            Dim repair_module As String
            Dim ser_code As String
            Dim cct_desc As String
            Dim created_dt As Object

            Dim strTime As Date
            ' The stamp is the server's local time moved forward ten hours. It becomes the first
            ' CSV field, formatted by the current culture.
            strTime = DateTime.Now.AddHours(10)

            Dim dsRows As DataTable = dsCCT.Tables(0)

            ' The setting is concatenated directly with the file name, so it must end with a
            ' separator: a value of uploads\ yields uploads\CCTUploadError.csv.
            path = System.Configuration.ConfigurationSettings.AppSettings("CCTFilePath")
            path += "CCTUploadError.csv"

            Dim i As Integer
            Dim drows As DataRow
            ' AppendText keeps the lines of earlier failures, and CreateText starts the file on
            ' first use.
            If File.Exists(path) = True Then
                fsin = File.AppendText(path)

            Else
                fsin = File.CreateText(path)
            End If

            drows = dsRows.Rows(ierrorRow)

            ' Columns are read by position 0 to 6, so the source table must keep this order. A
            ' DBNull in any of them becomes an empty field, and the CSV fields follow these
            ' positions rather than the variable names.
            If IsDBNull(drows(0)) Then
                cct_ref = ""
            Else
                cct_ref = drows(0)
            End If

            If IsDBNull(drows(1)) Then
                model_code = ""
            Else
                model_code = drows(1)
            End If

            If IsDBNull(drows(2)) Then
                cct_desc = ""
            Else
                cct_desc = drows(2)
            End If

            If IsDBNull(drows(3)) Then
                stk_code = ""
            Else
                stk_code = drows(3)
            End If

            If IsDBNull(drows(4)) Then
                repair_module = ""
            Else
                repair_module = drows(4)
            End If

            If IsDBNull(drows(5)) Then
                ser_code = ""
            Else
                ser_code = drows(5)
            End If

            If IsDBNull(drows(6)) Then
                created_dt = ""
            Else
                created_dt = drows(6)
            End If

            fsin.WriteLine("{0},{1},{2},{3},{4},{5},{6},{7}", strTime, cct_ref, model_code, cct_desc, stk_code, repair_module, ser_code, created_dt)
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "in writeErrorFile() of clsCctRefHandler")
            Throw exp
        Finally
            ' Closing here, after success or failure, flushes the appended line; fsin is Nothing
            ' only when opening the file failed.
            If Not fsin Is Nothing Then fsin.Close()
        End Try
    End Function
#End Region

End Class
