' Fetches report data for zones, sales reps, regions and customers by running SQL Server stored
' procedures and returning each result as a DataSet. Every public method follows the same path: it
' packs its arguments into a fixed-size SqlParameter array, resolves the connection string, then
' hands both to SqlHelper.ExecuteDataset. The connection string is found by reading the key held
' in the current web session under "DBConnection" and looking that key up in the application
' settings. The class keeps no fields, so the only shared state is that session entry, and each
' call must run inside an HTTP request whose session has it set. Each method ending in 2008 builds
' the same parameters and calls the same procedure as its unsuffixed partner.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Web

''' <summary>
''' Stateless, so one instance can serve any number of calls; every method is independent and can be
''' called in any order.
''' </summary>
Public Class clsZoneReportHandler

	Public Function LoadModelWiseSalesRpt(ByVal zoneType As String, ByVal zoneCode As String, ByVal from_date As DateTime, ByVal to_date As DateTime, ByVal salesrepCode As String) As DataSet
		Try
			' A VB array bound of 4 gives five slots, indexes 0 to 4, one per procedure parameter;
			' the bound must grow with any added parameter or the extra assignment throws
			' IndexOutOfRangeException.
			Dim prmArray(4) As SqlParameter
			prmArray(0) = New SqlParameter("@zone_type", zoneType)
			prmArray(1) = New SqlParameter("@zone_code", zoneCode)
            ' The dates go to the procedure as text holding only the day, so any time of day is
            ' dropped. In a .NET custom format the "/" is the current culture's date separator, so
            ' the exact text depends on the server's culture.
            prmArray(2) = New SqlParameter("@from_date", from_date.ToString("yyyy/MM/dd"))
            prmArray(3) = New SqlParameter("@to_date", to_date.ToString("yyyy/MM/dd"))
			' If salesrepCode is Nothing, ADO.NET treats the parameter as not supplied rather than
			' as SQL NULL; DBNull.Value would be needed to send a real NULL.
			prmArray(4) = New SqlParameter("@salesRep", salesrepCode)

			' HttpContext.Current and the session entry must both exist; a missing session key
			' makes ToString throw NullReferenceException before any database work starts.
			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Zone_ModelWiseSales_rpt", prmArray)
			Return dsData
		Catch ex As Exception
			' Rethrows whatever the parameter building, session lookup or query raised, so no
			' error is swallowed and the caller receives no partial DataSet.
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Same five parameters, same date handling and same procedure as LoadModelWiseSalesRpt, so
	''' both return the same data for the same inputs.
	''' </summary>
	Public Function LoadModelWiseSalesRpt2008(ByVal zoneType As String, ByVal zoneCode As String, ByVal from_date As DateTime, ByVal to_date As DateTime, ByVal salesrepCode As String) As DataSet
		Try
			Dim prmArray(4) As SqlParameter
			prmArray(0) = New SqlParameter("@zone_type", zoneType)
			prmArray(1) = New SqlParameter("@zone_code", zoneCode)
            prmArray(2) = New SqlParameter("@from_date", from_date.ToString("yyyy/MM/dd"))
            prmArray(3) = New SqlParameter("@to_date", to_date.ToString("yyyy/MM/dd"))
			prmArray(4) = New SqlParameter("@salesRep", salesrepCode)

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Zone_ModelWiseSales_rpt", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Public Function LoadModelWiseSalesRptAcer(ByVal zoneType As String, ByVal zoneCode As String, ByVal from_date As DateTime, ByVal to_date As DateTime, ByVal salesrepCode As String, ByVal brand_code As String, ByVal cat_code As String) As DataSet
		Try
			' Seven slots, indexes 0 to 6: the five zone report parameters followed by brand and
			' category codes.
			Dim prmArray(6) As SqlParameter
			prmArray(0) = New SqlParameter("@zone_type", zoneType)
			prmArray(1) = New SqlParameter("@zone_code", zoneCode)
            prmArray(2) = New SqlParameter("@from_date", from_date.ToString("yyyy/MM/dd"))
            prmArray(3) = New SqlParameter("@to_date", to_date.ToString("yyyy/MM/dd"))

			prmArray(4) = New SqlParameter("@salesRep", salesrepCode)
			prmArray(5) = New SqlParameter("@brand_code", brand_code)
			prmArray(6) = New SqlParameter("@cat_code", cat_code)

			' Targets the _acer variant of the zone procedure, which alone among these calls takes
			' brand and category filters.
			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Zone_ModelWiseSales_rpt_acer", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Matches LoadModelWiseSalesRptAcer parameter for parameter and calls the same _acer
	''' procedure.
	''' </summary>
	Public Function LoadModelWiseSalesRptAcer2008(ByVal zoneType As String, ByVal zoneCode As String, ByVal from_date As DateTime, ByVal to_date As DateTime, ByVal salesrepCode As String, ByVal brand_code As String, ByVal cat_code As String) As DataSet
		Try
			Dim prmArray(6) As SqlParameter
			prmArray(0) = New SqlParameter("@zone_type", zoneType)
			prmArray(1) = New SqlParameter("@zone_code", zoneCode)
			prmArray(2) = New SqlParameter("@from_date", from_date.ToString("yyyy/MM/dd"))
			prmArray(3) = New SqlParameter("@to_date", to_date.ToString("yyyy/MM/dd"))

			prmArray(4) = New SqlParameter("@salesRep", salesrepCode)
			prmArray(5) = New SqlParameter("@brand_code", brand_code)
			prmArray(6) = New SqlParameter("@cat_code", cat_code)

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Zone_ModelWiseSales_rpt_acer", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	'Sales Rep Selected .. 
	Public Function LoadSalesRepZonesModelWiseSalesRpt(ByVal salesRepCode As String, ByVal from_date As DateTime, ByVal to_date As DateTime) As DataSet
		Try
			' Three slots for the sales rep code and the two dates.
			Dim prmArray(2) As SqlParameter
			prmArray(0) = New SqlParameter("@salesrep_code", salesRepCode)
			' Unlike the zone and customer methods, the dates here are passed as DateTime values,
			' so their time of day reaches the procedure unchanged and no culture-dependent text
			' is involved.
			prmArray(1) = New SqlParameter("@from_date", from_date)
			prmArray(2) = New SqlParameter("@to_date", to_date)

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_SalesRepZones_ModelWiseSales_rpt", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Builds the same three parameters and calls the same procedure as
	''' LoadSalesRepZonesModelWiseSalesRpt.
	''' </summary>
	Public Function LoadSalesRepZonesModelWiseSalesRpt2008(ByVal salesRepCode As String, ByVal from_date As DateTime, ByVal to_date As DateTime) As DataSet
		Try
			Dim prmArray(2) As SqlParameter
			prmArray(0) = New SqlParameter("@salesrep_code", salesRepCode)
			prmArray(1) = New SqlParameter("@from_date", from_date)
			prmArray(2) = New SqlParameter("@to_date", to_date)

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_SalesRepZones_ModelWiseSales_rpt", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	'sales rep total..
	Public Function LoadSalesRepTotSpreadRpt(ByVal salesRepCode As String, ByVal from_date As DateTime, ByVal to_date As DateTime) As DataSet
		Try
			Dim prmArray(2) As SqlParameter
			prmArray(0) = New SqlParameter("@salesrep_code", salesRepCode)
			' Dates again go through as DateTime, so a to_date carrying midnight marks the start
			' of that day, not its end; any inclusive end is up to the procedure.
			prmArray(1) = New SqlParameter("@from_date", from_date)
			prmArray(2) = New SqlParameter("@to_date", to_date)

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_tot_spread_rpt", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Identical parameters and procedure to LoadSalesRepTotSpreadRpt.
	''' </summary>
	Public Function LoadSalesRepTotSpreadRpt2008(ByVal salesRepCode As String, ByVal from_date As DateTime, ByVal to_date As DateTime) As DataSet
		Try
			Dim prmArray(2) As SqlParameter
			prmArray(0) = New SqlParameter("@salesrep_code", salesRepCode)
			prmArray(1) = New SqlParameter("@from_date", from_date)
			prmArray(2) = New SqlParameter("@to_date", to_date)

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_tot_spread_rpt", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	'region total..
	Public Function LoadRegionTotSpreadRpt(ByVal regionCode As String, ByVal from_date As DateTime, ByVal to_date As DateTime) As DataSet
		Try
			Dim prmArray(2) As SqlParameter
			' The region code is sent under the name @regionStrSearch; the parameter name must
			' match the procedure's declaration exactly, whatever the argument is called here.
			prmArray(0) = New SqlParameter("@regionStrSearch", regionCode)
			prmArray(1) = New SqlParameter("@from_date", from_date)
			prmArray(2) = New SqlParameter("@to_date", to_date)

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_tot_spread_region_rpt", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Identical parameters and procedure to LoadRegionTotSpreadRpt.
	''' </summary>
	Public Function LoadRegionTotSpreadRpt2008(ByVal regionCode As String, ByVal from_date As DateTime, ByVal to_date As DateTime) As DataSet
		Try
			Dim prmArray(2) As SqlParameter
			prmArray(0) = New SqlParameter("@regionStrSearch", regionCode)
			prmArray(1) = New SqlParameter("@from_date", from_date)
			prmArray(2) = New SqlParameter("@to_date", to_date)

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_tot_spread_region_rpt", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	Public Function LoadCusomerSalesRep(ByVal custmCode As String, ByVal custmPhone As String, ByVal from_date As DateTime, ByVal to_date As DateTime) As DataSet
		Try
			' Four slots: customer code, phone number and the two dates.
			Dim prmArray(3) As SqlParameter
			prmArray(0) = New SqlParameter("@custm_code", custmCode)
			prmArray(1) = New SqlParameter("@phone_num", custmPhone)
            ' The customer procedures name their date parameters @strDateFrom and @strDateTo and
            ' receive them as the same day-only text as the zone reports, not as DateTime.
            prmArray(2) = New SqlParameter("@strDateFrom", from_date.ToString("yyyy/MM/dd"))
            prmArray(3) = New SqlParameter("@strDateTo", to_date.ToString("yyyy/MM/dd"))

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_custm_sales_rep", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Identical parameters and procedure to LoadCusomerSalesRep.
	''' </summary>
	Public Function LoadCusomerSalesRep2008(ByVal custmCode As String, ByVal custmPhone As String, ByVal from_date As DateTime, ByVal to_date As DateTime) As DataSet
		Try
			Dim prmArray(3) As SqlParameter
			prmArray(0) = New SqlParameter("@custm_code", custmCode)
			prmArray(1) = New SqlParameter("@phone_num", custmPhone)
			prmArray(2) = New SqlParameter("@strDateFrom", from_date.ToString("yyyy/MM/dd"))
			prmArray(3) = New SqlParameter("@strDateTo", to_date.ToString("yyyy/MM/dd"))

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_custm_sales_rep", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function
    Public Function LoadCusomerSalesDetRep(ByVal custmCode As String, ByVal custmPhone As String, ByVal from_date As DateTime, ByVal to_date As DateTime, ByVal category As String) As DataSet
        Try
            Dim prmArray(4) As SqlParameter
            prmArray(0) = New SqlParameter("@custm_code", custmCode)
            prmArray(1) = New SqlParameter("@phone_num", custmPhone)
            prmArray(2) = New SqlParameter("@strDateFrom", from_date.ToString("yyyy/MM/dd"))
            prmArray(3) = New SqlParameter("@strDateTo", to_date.ToString("yyyy/MM/dd"))
            ' The fifth parameter adds a category filter to the customer query, which is the only
            ' input this method sends beyond LoadCusomerSalesRep's four.
            prmArray(4) = New SqlParameter("@category", category)

            ' Uses the details procedure rather than spr_shw_custm_sales_rep, so the two customer
            ' methods are not interchangeable even though they share their first four parameters.
            Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_custm_sales_details", prmArray)
            Return dsData
        Catch ex As Exception
            Throw ex
        End Try
    End Function


	''' <summary>
	''' Identical parameters and procedure to LoadCusomerSalesDetRep.
	''' </summary>
	Public Function LoadCusomerSalesDetRep2008(ByVal custmCode As String, ByVal custmPhone As String, ByVal from_date As DateTime, ByVal to_date As DateTime, ByVal category As String) As DataSet
		Try
			Dim prmArray(4) As SqlParameter
			prmArray(0) = New SqlParameter("@custm_code", custmCode)
			prmArray(1) = New SqlParameter("@phone_num", custmPhone)
			prmArray(2) = New SqlParameter("@strDateFrom", from_date.ToString("yyyy/MM/dd"))
			prmArray(3) = New SqlParameter("@strDateTo", to_date.ToString("yyyy/MM/dd"))
			prmArray(4) = New SqlParameter("@category", category)

			Dim dsData As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_shw_custm_sales_details", prmArray)
			Return dsData
		Catch ex As Exception
			Throw ex
		End Try
	End Function

' StoredProcedures :

' spr_Get_SalesRepZones_ModelWiseSales_rpt
' spr_Get_Zone_ModelWiseSales_rpt
'spr_shw_custm_sales_details
'spr_shw_custm_sales_rep
'spr_shw_tot_spread_rpt
'spr_shw_tot_spread_region_rpt


End Class
