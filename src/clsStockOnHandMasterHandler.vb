' Reads and updates stock-on-hand rows and stock master values in SQL Server through SqlHelper.
' Every method takes its connection string from appSettings, under the key held in the current web
' session's "DBConnection" item, so it only works inside an HTTP request that has a session.
' LoadData and ListData build the same filtered SELECT from a clsStockOnHandMaster: LoadData
' copies the first matching row back into that object, and ListData returns all matches, with
' optional date limits. The update methods return the number of rows changed. No call order is
' needed between methods.
Imports System.Text
Imports System.Data.SqlClient
Imports System.Configuration
Imports Security.com.security.util

Public Class clsStockOnHandMasterHandler
    ''' <summary>
    ''' Runs once, when the type is first used, and registers the class name with SecurityInfo.
    ''' </summary>
    Shared Sub New()
        SecurityInfo.setClsName("clsStockOnHandMasterHandler")
    End Sub

    '************************************************************
    ' Name of member method	: LoadData
    ' Creation date			: 11-4-2012
    ' Description			: To query the DB and get the stock on hand record matching the given filters
    '*************************************************************
    Public Function LoadData(ByRef objClassData As clsStockOnHandMaster) As Boolean

        Dim l_location As String, l_mobile_type As String
        Dim l_reader As SqlDataReader
        Dim strQuery As StringBuilder
        Dim l_dataFound As Boolean, stk_code As String
        Dim l_params As New List(Of SqlParameter)

        Try
            ' Set default values.
            l_location = UCase(objClassData.loc_code)
            stk_code = UCase(objClassData.stk_code)
            l_mobile_type = UCase(objClassData.mobile_type)
            l_dataFound = False

            strQuery = New StringBuilder()
            ' Query the details from the stock on hand table for the specified filters
            SecurityInfo.setMethodName("LoadData")
            SecurityInfo.setClsName("clsStockOnHandMasterHandler")

            ' WHERE 1=1 lets each optional filter below start with " AND" whatever filters come
            ' before it. With all three filters blank, the query selects the whole table.
            strQuery.Append("SELECT loc_code, stk_code, mobile_type, qty, upd_dt FROM tbl_gen_stock_on_hand WHERE 1=1")

            If Trim(l_location) <> "" Then
                strQuery.Append(" AND UPPER(loc_code) = @loc_code")
                l_params.Add(New SqlParameter("@loc_code", l_location))
            End If

            If Trim(stk_code) <> "" Then
                strQuery.Append(" AND UPPER(stk_code) = @stk_code")
                l_params.Add(New SqlParameter("@stk_code", stk_code))
            End If

            If Trim(l_mobile_type) <> "" Then
                strQuery.Append(" AND UPPER(mobile_type) = @mobile_type")
                l_params.Add(New SqlParameter("@mobile_type", l_mobile_type))
            End If

            ' The parameter list holds exactly the placeholders that were appended, so SQL text
            ' and parameters stay in step.
            l_reader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strQuery.ToString, l_params.ToArray())

            ' If the stock record is found: load it in variables
            If l_reader.Read Then
                objClassData.loc_code = l_reader("loc_code")
                objClassData.stk_code = l_reader("stk_code")
                objClassData.mobile_type = l_reader("mobile_type")
                objClassData.qty = l_reader("qty")
                ' upd_dt goes through Convert.ToDateTime while the other columns are assigned
                ' directly from the reader value.
                objClassData.upd_dt = Convert.ToDateTime(l_reader("upd_dt"))
                l_dataFound = True
            End If
            l_reader.Close()

            strQuery = Nothing
            Return l_dataFound
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same three filters as LoadData and returns every matching row in a DataSet instead
    ''' of filling objClassData. FromDate and ToDate are optional, and they change the date filter
    ''' depending on which of them are supplied.
    ''' </summary>
    Public Function ListData(ByRef objClassData As clsStockOnHandMaster, Optional ByVal FromDate As String = "", Optional ByVal ToDate As String = "") As DataSet

        Dim l_location As String, l_mobile_type As String
        Dim l_reader As SqlDataReader
        Dim strQuery As StringBuilder
        Dim l_dataFound As Boolean, stk_code As String
        Dim l_params As New List(Of SqlParameter)

        ' Set default values.
        l_location = UCase(objClassData.loc_code)
        stk_code = UCase(objClassData.stk_code)
        l_mobile_type = UCase(objClassData.mobile_type)
        l_dataFound = False

        strQuery = New StringBuilder()
        ' Query the details from the stock on hand table for the specified filters
        SecurityInfo.setMethodName("ListData")
        SecurityInfo.setClsName("clsStockOnHandMasterHandler")

        strQuery.Append("SELECT loc_code, stk_code, mobile_type, qty, upd_dt FROM tbl_gen_stock_on_hand WHERE 1=1")

        If Trim(l_location) <> "" Then
            strQuery.Append(" AND UPPER(loc_code) = @loc_code")
            l_params.Add(New SqlParameter("@loc_code", l_location))
        End If

        If Trim(stk_code) <> "" Then
            strQuery.Append(" AND UPPER(stk_code) = @stk_code")
            l_params.Add(New SqlParameter("@stk_code", stk_code))
        End If

        If Trim(l_mobile_type) <> "" Then
            strQuery.Append(" AND UPPER(mobile_type) = @mobile_type")
            l_params.Add(New SqlParameter("@mobile_type", l_mobile_type))
        End If

        ' With both dates, upd_dt is cut to its day by formatting it with style 103 and converting
        ' back, so the time of day is dropped and both ends are inclusive. For example, 10/03/2012
        ' to 12/03/2012 matches a row updated at 12/03/2012 18:30.
        If Trim(FromDate) <> "" And Trim(ToDate) <> "" Then
            ' FromDate and ToDate are dd/mm/yyyy strings.
            strQuery.Append(" AND (CONVERT(DATETIME,CONVERT(VARCHAR(10),upd_dt,103),103) BETWEEN CONVERT(DATETIME,@from_date,103) AND CONVERT(DATETIME,@to_date,103))")
            l_params.Add(New SqlParameter("@from_date", FromDate))
            l_params.Add(New SqlParameter("@to_date", ToDate))
        Else

            ' With only one date, BETWEEN x AND x is an exact string match on the dd/mm/yyyy text
            ' of upd_dt. For example, FromDate "05/03/2012" matches only rows updated on that day,
            ' and "5/3/2012" matches nothing.
            If Trim(FromDate) <> "" Then
                strQuery.Append(" AND (CONVERT(VARCHAR(10),upd_dt,103) BETWEEN @from_date AND @from_date)")
                l_params.Add(New SqlParameter("@from_date", FromDate))
            End If

            If Trim(ToDate) <> "" Then
                strQuery.Append(" AND (CONVERT(VARCHAR(10),upd_dt,103) BETWEEN @to_date AND @to_date)")
                l_params.Add(New SqlParameter("@to_date", ToDate))
            End If

        End If

        Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strQuery.ToString, l_params.ToArray())

    End Function

    ''' <summary>
    ''' Only rows with mobile_type 'SL' at loc_code are touched. When model is "N", qtyFullStock is
    ''' set for one stock code. For any other value, stk_code is treated as a model code, and
    ''' qtyFullModel is set on each stock at that location whose master row has that model. Returns
    ''' the total rows affected, which is 0 when nothing matches.
    ''' </summary>
    Public Function updateFullStock(ByVal qty As String, ByVal loc_code As String, ByVal stk_code As String, ByVal model As String, ByVal usercode As String) As Integer
        Dim strQuery As String = ""
        Dim count As Integer = 0
        Dim ds As DataSet

        Dim strQuery_Model As String
        Dim iCount As Integer
        Dim stkmodelcode As String

        If model = "N" Then '^ if model is no, then we will update the full stock of the stock item
            strQuery = "update tbl_gen_stock_on_hand set qtyFullStock = @qty,upd_dt = getdate(),upd_by = @upd_by where loc_code = @loc_code and mobile_type = 'SL' and stk_code = @stk_code  "

            count = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strQuery, _
                New SqlParameter("@qty", qty.ToString), _
                New SqlParameter("@upd_by", If(usercode, "")), _
                New SqlParameter("@loc_code", If(loc_code, "")), _
                New SqlParameter("@stk_code", If(stk_code, "")))

        Else ' ^ if model else yes
            ' The join with tbl_mst_stock turns the model code into stock codes held at this
            ' location; the stk_code argument is bound as @model_code.
            strQuery_Model = "select hand.stk_code from tbl_gen_stock_on_hand hand inner join tbl_mst_stock stock on (hand.stk_Code = stock.stk_code) where hand.loc_code = @loc_code and stock.model_code = @model_code" '' this is done so that we can get the stk_code for the stock that has that model

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strQuery_Model, _
                New SqlParameter("@loc_code", If(loc_code, "")), _
                New SqlParameter("@model_code", If(stk_code, "")))

            iCount = 0

            ' Runs one UPDATE for each returned stock code and adds up their affected-row counts.
            ' If the lookup returns no rows, the loop does not run and count stays 0.
            While iCount <= ds.Tables(0).Rows.Count - 1
                strQuery = "update tbl_gen_stock_on_hand set qtyFullModel = @qty ,upd_dt = getdate(),upd_by = @upd_by where loc_code = @loc_code and mobile_type = 'SL' and stk_code = @stk_code " '' if model = yes then we will update the full model of what ever stock we get up there for us

                count += SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strQuery, _
                    New SqlParameter("@qty", qty.ToString()), _
                    New SqlParameter("@upd_by", If(usercode, "")), _
                    New SqlParameter("@loc_code", If(loc_code, "")), _
                    New SqlParameter("@stk_code", ds.Tables(0).Rows(iCount).Item("stk_code").ToString()))

                iCount = iCount + 1
            End While
        End If '^ end of model = "N"

        Return count

    End Function

    ''' <summary>
    ''' Sets the saving value on the stock master row for stk_code and returns the number of rows
    ''' updated, which is 0 for an unknown code.
    ''' </summary>
    Public Function updateStockSaving(ByVal stk_code As String, ByVal saving As String) As Integer
        Dim strQuery As String = ""
        Dim count As Integer = 0

        strQuery = "update tbl_mst_stock set saving = @saving where stk_code = @stk_code  "

        count = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strQuery, _
            New SqlParameter("@saving", saving.ToString), _
            New SqlParameter("@stk_code", If(stk_code, "")))

        Return count
    End Function

    Function UpdateMyTable(ByVal field1 As String, ByVal field2 As String) As Integer
        Dim strQuery As String = ""
        Dim count As Integer = 0

        Dim invoice_hdr As DataSet
        Dim aub_no As String

        ' Builds aub_no as "9" followed by characters 5–8 and 10–13 of field1. For example,
        ' "ABCD1234X5678" gives "912345678". field1 must be at least 13 characters long or
        ' Substring throws.
        aub_no = "9" & field1.Substring(4, 4) & field1.Substring(9, 4)

        ' Inserts one invoice header row with fixed zero policy and protection values. field2 is
        ' passed through InvertDateMonth before SQL converts it to a datetime, and an empty string
        ' is bound when that call returns Nothing.
        strQuery = "insert into tbl_pur_invoice_hdr(aub_no,aub_date,policy_no,created_dt,created_by,protection_value) values (@aub_no,convert(datetime,@aub_date),0,getdate(),'JSMITH',0)"

        count = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strQuery, _
            New SqlParameter("@aub_no", aub_no), _
            New SqlParameter("@aub_date", If(clsCommonFunctions.InvertDateMonth(field2), "")))

        Return count
    End Function
End Class
