Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Reads spare-parts stock for the service centre. Every method takes its connection string from
''' the appSettings key named by the session value "DBConnection". Failures are logged through
''' fccException and then rethrown.
''' </summary>
Public Class clsSerRepSparesInquiryHandler

    ''' <summary>
    ''' Lists stock on hand of one part per location. "L000" selects all locations of type locType,
    ''' and any other value is taken as a single location code.
    ''' </summary>
    Public Function listData(ByVal wtxt_PartCode_val As String, ByVal wddl_Workshop_val As String, ByVal locType As String) As DataSet
        'Get the data from the database into a dataset  
        Try

            Dim strQuery As String
            If wddl_Workshop_val = "L000" Then
                strQuery = " SELECT SOH.loc_Code LocCode,LOC.loc_name LocName ,SOH.qty Qty from tbl_gen_stock_on_hand SOH, tbl_mst_location LOC where LOC.loc_code=SOH.loc_code and LOC.loc_type=@locType and SOH.stk_code=@partCode"
            Else
                strQuery = "SELECT SOH.loc_Code LocCode,LOC.loc_name LocName ,SOH.qty Qty from tbl_gen_stock_on_hand  SOH,tbl_mst_location LOC where LOC.loc_code=SOH.loc_code and SOH.stk_code=@partCode AND SOH.loc_code=@workshop"
            End If
            ' All three parameters are always sent, whichever query was chosen, and SQL Server
            ' ignores the ones the text does not reference. A null argument becomes an empty
            ' string so that each parameter carries a value.
            Dim ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery,
                                              New SqlParameter("@locType", If(locType, "")),
                                              New SqlParameter("@partCode", If(wtxt_PartCode_val, "")),
                                              New SqlParameter("@workshop", If(wddl_Workshop_val, "")))
            Return ds
        Catch ex As Exception
            Dim exp As New fccException
            Dim strMsg As String
            ' Write the error message in the form of 
            ' Error + Message/Method/Page where error was generated:Error while --
            strMsg = " Listing of records for Spare Parts "
            exp.GetErrorMessage(ex, strMsg)
            ' Rethrown after logging so that callers still see the failure.
            Throw (ex)
            'If you don't want to throw an error and want to handle the error here
            'then do not write the "Throw" statement
        End Try
    End Function

    ''' <summary>
    ''' Builds the same queries and behaves the same as listData.
    ''' </summary>
    Public Function listData2008(ByVal wtxt_PartCode_val As String, ByVal wddl_Workshop_val As String, ByVal locType As String) As DataSet
        'Get the data from the database into a dataset  
        Try

            Dim strQuery As String
            If wddl_Workshop_val = "L000" Then
                strQuery = " SELECT SOH.loc_Code LocCode,LOC.loc_name LocName ,SOH.qty Qty from tbl_gen_stock_on_hand SOH, tbl_mst_location LOC where LOC.loc_code=SOH.loc_code and LOC.loc_type=@locType and SOH.stk_code=@partCode"
            Else
                strQuery = "SELECT SOH.loc_Code LocCode,LOC.loc_name LocName ,SOH.qty Qty from tbl_gen_stock_on_hand  SOH,tbl_mst_location LOC where LOC.loc_code=SOH.loc_code and SOH.stk_code=@partCode AND SOH.loc_code=@workshop"
            End If
            Dim ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery,
                                              New SqlParameter("@locType", If(locType, "")),
                                              New SqlParameter("@partCode", If(wtxt_PartCode_val, "")),
                                              New SqlParameter("@workshop", If(wddl_Workshop_val, "")))
            Return ds
        Catch ex As Exception
            Dim exp As New fccException
            Dim strMsg As String
            ' Write the error message in the form of 
            ' Error + Message/Method/Page where error was generated:Error while --
            strMsg = " Listing of records for Spare Parts "
            exp.GetErrorMessage(ex, strMsg)
            Throw (ex)
            'If you don't want to throw an error and want to handle the error here
            'then do not write the "Throw" statement
        End Try
    End Function

    ''' <summary>
    ''' With byStk "Y", this returns one row per location holding more than zero of the part, or of
    ''' any part that shares its parent. Only the first parent row found is used. Otherwise the code
    ''' is read as a model code, and one row is returned per part of that model with its quantity
    ''' summed across locations.
    ''' </summary>
    Public Function listData2008New(ByVal wtxt_PartCode_val As String, ByVal wddl_Workshop_val As String, ByVal locType As String, ByRef byStk As String) As DataSet
        'Get the data from the database into a dataset  
        Try

            Dim strQuery As String
            If byStk = "Y" Then
                ' "L000" is tested before "All", so in this branch only values other than those
                ' two filter to a single location.
                If wddl_Workshop_val = "L000" Then
                    ' Location 'G057' and inactive locations are left out of every listing query
                    ' in this method.
                    strQuery = " SELECT ms.model_code,ms.stk_code,ms.stk_desc,LOC.loc_code,LOC.loc_name LocName,SOH.qty Qty,sel_price from tbl_gen_stock_on_hand SOH, tbl_mst_location LOC,tbl_mst_stock ms left join tbl_mst_stk_parent sp on ms.stk_code=sp.child where LOC.loc_code=SOH.loc_code and SOH.stk_code=ms.stk_code and LOC.loc_type=@locType and (SOH.stk_code in (select child from tbl_mst_stk_parent where parent= (select top 1  parent from tbl_mst_stk_parent where child=@partCode)) or SOH.stk_code=@partCode)  and LOC.loc_code!='G057' and SOH.qty>0 and LOC.active='Y' order by ms.stk_desc"
                ElseIf wddl_Workshop_val <> "All" Then
                    strQuery = "SELECT ms.model_code,ms.stk_code,ms.stk_desc,LOC.loc_code,LOC.loc_name LocName,SOH.qty Qty,sel_price from tbl_gen_stock_on_hand  SOH,tbl_mst_location LOC ,tbl_mst_stock ms left join tbl_mst_stk_parent sp on ms.stk_code=sp.child where LOC.loc_code=SOH.loc_code  and SOH.stk_code=ms.stk_code and (SOH.stk_code in (select child from tbl_mst_stk_parent where parent= (select top 1  parent from tbl_mst_stk_parent where child=@partCode)) or SOH.stk_code=@partCode) AND SOH.loc_code=@workshop  and LOC.loc_code!='G057' and SOH.qty>0 and LOC.active='Y' order by ms.stk_desc"
                Else
                    strQuery = "SELECT ms.model_code,ms.stk_code,ms.stk_desc,LOC.loc_code,LOC.loc_name LocName,SOH.qty Qty,sel_price from tbl_gen_stock_on_hand  SOH,tbl_mst_location LOC ,tbl_mst_stock ms left join tbl_mst_stk_parent sp on ms.stk_code=sp.child where LOC.loc_code=SOH.loc_code  and SOH.stk_code=ms.stk_code and (SOH.stk_code in (select child from tbl_mst_stk_parent where parent= (select top 1  parent from tbl_mst_stk_parent where child=@partCode)) or SOH.stk_code=@partCode)  and LOC.loc_code!='G057' and SOH.qty>0 and LOC.active='Y' order by ms.stk_desc"
                End If

            Else
                If wddl_Workshop_val = "L000" Then
                    ' There is no qty > 0 filter here, so parts whose summed quantity is zero
                    ' still appear. For example, 3 in one location and 2 in another give one row
                    ' with Qty 5. The max('Zenvatra') column carries a constant and has no name.
                    strQuery = "SELECT ms.model_code,ms.stk_code,ms.stk_desc,max('Zenvatra'),sum(SOH.qty) Qty,sel_price from tbl_gen_stock_on_hand SOH, tbl_mst_location LOC,tbl_mst_stock ms left join tbl_mst_stk_parent sp on ms.stk_code=sp.child where LOC.loc_code=SOH.loc_code and ms.stk_code=SOH.stk_code and LOC.loc_type=@locType and ms.model_code=@partCode and cat_code='02' and LOC.loc_code!='G057' and LOC.active='Y' group by ms.model_code,ms.stk_code,ms.stk_desc,sel_price  order by ms.stk_desc"
                ElseIf wddl_Workshop_val = "All" Then
                    strQuery = "SELECT ms.model_code,ms.stk_code,ms.stk_desc,max('Zenvatra'),sum(SOH.qty) Qty,sel_price from tbl_gen_stock_on_hand  SOH,tbl_mst_location LOC ,tbl_mst_stock ms left join tbl_mst_stk_parent sp on ms.stk_code=sp.child where LOC.loc_code=SOH.loc_code and ms.stk_code=SOH.stk_code and ms.model_code=@partCode and cat_code='02' and LOC.loc_code!='G057' and LOC.active='Y' group by ms.model_code,ms.stk_code,ms.stk_desc,sel_price   order by ms.stk_desc"
                Else
                    strQuery = "SELECT ms.model_code,ms.stk_code,ms.stk_desc,max('Zenvatra'),sum(SOH.qty) Qty,sel_price from tbl_gen_stock_on_hand  SOH,tbl_mst_location LOC ,tbl_mst_stock ms  left join tbl_mst_stk_parent sp on ms.stk_code=sp.child where LOC.loc_code=SOH.loc_code and ms.stk_code=SOH.stk_code AND SOH.loc_code=@workshop and ms.model_code=@partCode and cat_code='02' and LOC.loc_code!='G057' and LOC.active='Y' group by ms.model_code,ms.stk_code,ms.stk_desc,sel_price   order by ms.stk_desc"
                End If
            End If
            Dim ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery,
                                              New SqlParameter("@locType", If(locType, "")),
                                              New SqlParameter("@partCode", If(wtxt_PartCode_val, "")),
                                              New SqlParameter("@workshop", If(wddl_Workshop_val, "")))
            Return ds
        Catch ex As Exception
            Dim exp As New fccException
            Dim strMsg As String
            ' Write the error message in the form of 
            ' Error + Message/Method/Page where error was generated:Error while --
            strMsg = " Listing of records for Spare Parts "
            exp.GetErrorMessage(ex, strMsg)
            Throw (ex)
            'If you don't want to throw an error and want to handle the error here
            'then do not write the "Throw" statement
        End Try
    End Function


    ''' <summary>
    ''' Only a value other than "Y" builds a query. It lists every part with cat_code '02' across
    ''' all active locations except 'G057', summed per part, and takes no parameters.
    ''' </summary>
    Public Function listData2008FullNew(ByVal locType As String, ByRef IsNokia As String) As DataSet
        'Get the data from the database into a dataset  
        Try

            Dim strQuery As String = Nothing
            If IsNokia = "Y" Then
            Else
                strQuery = "SELECT ms.model_code,ms.stk_code,ms.stk_desc,max('Zenvatra'),sum(SOH.qty) Qty,sel_price from tbl_gen_stock_on_hand  SOH,tbl_mst_location LOC ,tbl_mst_stock ms left join tbl_mst_stk_parent sp on ms.stk_code=sp.child where LOC.loc_code=SOH.loc_code and ms.stk_code=SOH.stk_code and cat_code='02' and LOC.loc_code!='G057' and LOC.active='Y' group by ms.model_code,ms.stk_code,ms.stk_desc,sel_price   order by ms.stk_desc"
            End If

            Dim ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)
            Return ds
        Catch ex As Exception
            Dim exp As New fccException
            Dim strMsg As String
            ' Write the error message in the form of 
            ' Error + Message/Method/Page where error was generated:Error while --
            strMsg = " Listing of records for Spare Parts "
            exp.GetErrorMessage(ex, strMsg)
            Throw (ex)
            'If you don't want to throw an error and want to handle the error here
            'then do not write the "Throw" statement
        End Try
    End Function

    Public Function CodeDesc(ByVal strPartCode As String) As String
        Try
            Dim strStockDescription As String
            Dim strQuery As String = "SELECT stk_desc AS Expr1 FROM tbl_mst_stock WHERE stk_code = @partCode"
            ' Returns Nothing when no row has this stock code.
            strStockDescription = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery,
                                                          New SqlParameter("@partCode", If(strPartCode, "")))
            Return strStockDescription
        Catch ex As Exception
            Dim exp As New fccException
            Dim strMsg As String
            ' Write the error message in the form of 
            ' Error + Message/Method/Page where error was generated:Error while --
            strMsg = " Getting stock description for stock codes "
            exp.GetErrorMessage(ex, strMsg)
            Throw (ex)
            'If you don't want to throw an error and want to handle the error here
            'then do not write the "Throw" statement
        End Try
    End Function

    Public Function CodePrice(ByVal strPartCode As String) As String
        Try
            Dim strStockDescription As String

            ' ISNULL turns a missing price into 0 so the scalar converts to a String. An unknown
            ' stock code still returns Nothing.
            Dim strQuery As String = "SELECT isnull(sel_price,0) selPrice FROM tbl_mst_stock WHERE stk_code = @partCode"
            strStockDescription = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery,
                                                          New SqlParameter("@partCode", If(strPartCode, "")))

            Return strStockDescription
        Catch ex As Exception
            Dim exp As New fccException
            Dim strMsg As String
            ' Write the error message in the form of 
            ' Error + Message/Method/Page where error was generated:Error while --
            strMsg = " Getting stock description for stock codes "
            exp.GetErrorMessage(ex, strMsg)
            Throw (ex)
            'If you don't want to throw an error and want to handle the error here
            'then do not write the "Throw" statement
        End Try
    End Function

    ''' <summary>
    ''' Totals a part's quantity across locations of type 'W', or within one location unless the
    ''' value is "L000". This method takes no location type from the caller.
    ''' </summary>
    Public Function TotalQty(ByVal wtxt_PartCode_val As String, ByVal wddl_Workshop_val As String) As Integer
        Try

            Dim sum As Integer
            Dim strQuery As String
            If wddl_Workshop_val = "L000" Then
                ' The location type is fixed to 'W' here, whereas listData takes it from the
                ' caller.
                strQuery = "SELECT SUM(SOH.qty)As Total from tbl_gen_stock_on_hand SOH,tbl_mst_location LOC where LOC.loc_code=SOH.loc_code and LOC.loc_type='W' and SOH.stk_code=@partCode"
            Else
                strQuery = "SELECT  SUM(SOH.qty)As Total from tbl_gen_stock_on_hand SOH,tbl_mst_location LOC where LOC.loc_code=SOH.loc_code and LOC.loc_type='W' and SOH.stk_code=@partCode AND SOH.loc_code=@workshop"
            End If
            ' SUM over no matching rows yields NULL, which arrives here as DBNull. In that case
            ' the method returns 0, the default value of sum.
            If IsDBNull(SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery,
                                                New SqlParameter("@partCode", If(wtxt_PartCode_val, "")),
                                                New SqlParameter("@workshop", If(wddl_Workshop_val, "")))) Then
                Return sum
            Else
                ' The query runs a second time to read the value, because the first call only
                ' tested for DBNull. For example, quantities of 4 and 6 return 10.
                sum = CType(SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery,
                                                    New SqlParameter("@partCode", If(wtxt_PartCode_val, "")),
                                                    New SqlParameter("@workshop", If(wddl_Workshop_val, ""))), Integer)

                Return sum
            End If

        Catch ex As Exception
            Dim exp As New fccException
            Dim strMsg As String
            ' Write the error message in the form of 
            ' Error + Message/Method/Page where error was generated:Error while --
            strMsg = " Getting the total quantity of the parts available "
            exp.GetErrorMessage(ex, strMsg)
            Throw (ex)
            'If you don't want to throw an error and want to handle the error here
            'then do not write the "Throw" statement
        End Try
    End Function
End Class
