' Supplies DataSets of zones (clusters, branches, provinces, regions, sub regions, showrooms and
' sales reps), either for a user code or for a parent zone. Each method builds a SqlParameter
' array, resolves the connection string in two steps and passes both to SqlHelper.ExecuteDataset.
' The single-argument methods call stored procedures keyed on a user code. The zoneType/zoneCode
' overloads compare zoneType with configured marker values and run parameterized text SQL that
' walks the cluster, branch, province and region tables downward. Results depend only on the
' arguments, the current session and configuration, so the methods can be called in any order, but
' each needs a live HttpContext with a session.
Imports System.Data.SqlClient


''' <summary>
''' Each method does one independent database round trip and returns its result straight to the
''' caller; nothing is cached between calls.
''' </summary>
Public Class clsZoneHandler
    Dim cmf As New clsCommonFunctions


    'Retrieve cluster list 
    Public Function GetClusterList(ByVal userCode As String) As DataSet
        Try
            Dim ds As New DataSet

            'Implement stored procedure parameters
            Dim parameters(0) As SqlParameter
            ' Dim parameters(0) gives a one-element array because VB array bounds are upper
            ' indices; the name @userCode must match the stored procedure's parameter.
            parameters(0) = New SqlParameter("@userCode", userCode)
            ' The session value "DBConnection" is not the connection string itself but the
            ' appSettings key whose value is. If the session lacks that entry, ToString on Nothing
            ' raises a NullReferenceException, which reaches the caller through the Catch below.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_clusters_List", parameters)
            Return ds
        Catch ex As Exception
            ' No handling happens here; any configuration, connection or SQL error is passed on to
            ' the caller.
            Throw ex
        End Try
    End Function


    'Retrieve cluster list 
    Public Function GetManagerClusterList(ByVal user_code As String)
        ' With no As clause the function's declared return type is Object, so callers receive the
        ' DataSet typed as Object. It runs the same stored procedure with the same parameter as
        ' GetClusterList, so both give the same rows for the same user code.
        Try
            Dim ds As New DataSet

            'Implement stored procedure parameters
            Dim parameters(0) As SqlParameter
            parameters(0) = New SqlParameter("@userCode", user_code)
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_clusters_List", parameters)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Retrieve branch list 
    Public Function GetBranchList(ByVal userCode As String) As DataSet
        Try
            Dim ds As New DataSet

            'Implement stored procedure parameters
            Dim parameters(0) As SqlParameter
            parameters(0) = New SqlParameter("@userCode", userCode)
            ' Same pattern as GetClusterList, but calls the branch stored procedure.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_branch_List", parameters)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Retrieve branch list 
    Public Function GetBranchList(ByVal zoneType As String, ByVal zoneCode As String) As DataSet
        Try
           

            ' zoneType is matched against this configured value rather than a literal. If the
            ' "Cluster" key is missing, Get returns Nothing, and VB string "=" treats Nothing as
            ' "". An empty or Nothing zoneType would then take the cluster path.
            Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
        

            ' Only the cluster level sits above branches, so branches are found directly by their
            ' cluster_code column.
            If zoneType = Cluster Then

                'To get branches list
                Dim sql As String = "SELECT	branch_code,branch_name  FROM tbl_mst_branch WHERE cluster_code=@zoneCode ORDER BY branch_name"
                Dim parameters(0) As SqlParameter
                ' If(zoneCode, "") binds an empty string when zoneCode is Nothing, so the query
                ' then matches only rows whose code is the empty string.
                parameters(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
                Dim dt As DataSet
                ' CommandType.Text with the @zoneCode placeholder keeps the caller's value as a
                ' bound parameter instead of splicing it into the SQL text.
                dt = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters)

                'Return DataSet
                Return dt
            End If

            'other zone types return Nothing
            Return Nothing

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Retrieve branch list 
    Public Function GetManagerBranchList(ByVal user_code As String) As DataSet
        Try
            Dim ds As New DataSet

            'Implement stored procedure parameters
            Dim parameters(0) As SqlParameter
            parameters(0) = New SqlParameter("@userCode", user_code)
            ' Calls the same stored procedure as GetBranchList(userCode), so both return the same
            ' rows for the same code.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_branch_List", parameters)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Retrieve province list 
    Public Function GetProvinceList(ByVal userCode As String) As DataSet
        Try
            Dim ds As New DataSet

            'Implement stored procedure parameters
            Dim parameters(0) As SqlParameter
            parameters(0) = New SqlParameter("@userCode", userCode)
            ' Same pattern as the other user-code lookups, using the province stored procedure.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_province_List", parameters)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Retrieve province list 
    Public Function GetProvinceList(ByVal zoneType As String, ByVal zoneCode As String) As DataSet
        Try
            ' Both markers are read on every call, so a changed config value takes effect without
            ' rebuilding the class.
            Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
            Dim Branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")

            ' For a cluster, provinces are reached through their branches. For example, if cluster
            ' C1 holds branches B1 and B2, every province whose branch_code is B1 or B2 is
            ' returned, sorted by name.
            If zoneType = Cluster Then
                    'To get Provinces list
                Dim sql As String = "SELECT	province_code,province_name  FROM tbl_mst_province WHERE branch_code IN (SELECT branch_code FROM tbl_mst_branch WHERE cluster_code=@zoneCode )ORDER BY province_name"
                Dim parameters(0) As SqlParameter
                parameters(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
                Dim dt As DataSet
                dt = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters)

                'Return DataSet
                Return dt
            End If
            ' For a branch, provinces link to it directly, so no subquery is needed.
            If zoneType = Branch Then
                
                'To get Provinces list
                Dim sql As String = "SELECT	province_code,province_name  FROM tbl_mst_province WHERE branch_code=@zoneCode ORDER BY province_name"
                Dim parameters(0) As SqlParameter
                parameters(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
                Dim dt As DataSet
                dt = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters)

                'Return DataSet
                Return dt
            End If
            'other zone types return Nothing
            Return Nothing

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    'Retrieve province list 
    Public Function GetManagerProvinceList(ByVal user_code As String) As DataSet
        Try
            Dim ds As New DataSet

            'Implement stored procedure parameters
            Dim parameters(0) As SqlParameter
            parameters(0) = New SqlParameter("@userCode", user_code)
            ' Calls the same stored procedure as GetProvinceList(userCode).
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_province_List", parameters)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Retrieve region list 
    Public Function GetRegionList(ByVal userCode As String) As DataSet
        Try
            Dim ds As New DataSet

            'Implement stored procedure parameters
            Dim parameters(0) As SqlParameter
            parameters(0) = New SqlParameter("@userCode", userCode)
            ' Uses the region stored procedure with the user code as its only parameter.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_region_List", parameters)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Retrieve Sub region list 
    Public Function GetSubRegionList(ByVal userCode As String) As DataSet
        Try
            Dim ds As New DataSet

            'Implement stored procedure parameters
            Dim parameters(0) As SqlParameter
            parameters(0) = New SqlParameter("@userCode", userCode)
            ' Same single-parameter pattern, using the sub region stored procedure.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_sub_region_List", parameters)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Retrieve region list 
    Public Function GetRegionList(ByVal zoneType As String, ByVal zoneCode As String) As DataSet
        Try
            ' Four marker values are read from configuration. The checks below run in order
            ' Cluster, Branch, Province, SalesRep, and the first match returns, so if two keys
            ' held the same value the earlier path would win.
            Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
            Dim Branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
            Dim Province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
            Dim SalesRep As String = System.Configuration.ConfigurationSettings.AppSettings.Get("SalesRep")

            ' Three levels of nesting are needed: cluster to branches, branches to provinces,
            ' provinces to regions. For example, cluster C1 → branches B1, B2 → provinces P1, P2,
            ' P3 → all regions in those provinces.
            If zoneType = Cluster Then

                'To get Regions list
                Dim sql As String = "SELECT	region_code,region_name  FROM tbl_mst_region WHERE province_code IN(SELECT	province_code FROM tbl_mst_province WHERE branch_code IN (SELECT branch_code FROM tbl_mst_branch WHERE cluster_code=@zoneCode )) ORDER BY region_name"
                Dim parameters(0) As SqlParameter
                parameters(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
                Dim dt As DataSet
                dt = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters)

                'Return DataSet
                Return dt   
            End If
            ' Starting one level lower, only the province-to-region step needs a subquery.
            If zoneType = Branch Then
                'To get Regions list
                Dim sql As String = "SELECT	region_code,region_name  FROM tbl_mst_region WHERE province_code IN(SELECT	province_code FROM tbl_mst_province WHERE branch_code=@zoneCode) ORDER BY region_name"
                Dim parameters(0) As SqlParameter
                parameters(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
                Dim dt As DataSet
                dt = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters)

                'Return DataSet
                Return dt
            End If
            ' Regions carry province_code themselves, so the province level filters directly.
            If zoneType = Province Then

                'To get Regions list
                Dim sql As String = "SELECT	region_code,region_name  FROM tbl_mst_region WHERE province_code=@zoneCode ORDER BY region_name"
                Dim parameters(0) As SqlParameter
                parameters(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
                Dim dt As DataSet
                dt = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters)

                'Return DataSet
                Return dt     
            End If
            ' Here zoneCode is a user code, not a zone code. The comma join ties each region to
            ' the user through salesrep_code, so a rep's regions are returned only when that user
            ' also has a row in tbl_mst_user.
            If zoneType = SalesRep Then

                'To get Regions list
                Dim sql As String = "SELECT	r.region_code,r.region_name  FROM tbl_mst_region r  ,tbl_mst_user u WHERE u.user_code =@zoneCode and u.user_code=r.salesrep_code  ORDER BY region_name"
                Dim parameters(0) As SqlParameter
                parameters(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
                Dim dt As DataSet
                dt = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters)

                'Return DataSet
                Return dt     
            End If

            'other zone types return Nothing

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Retrieve region list 
    Public Function GetManagerRegionList(ByVal user_code As String) As DataSet
        Try
            Dim ds As New DataSet

            'Implement stored procedure parameters
            Dim parameters(0) As SqlParameter
            parameters(0) = New SqlParameter("@userCode", user_code)
            ' Calls the same stored procedure as GetRegionList(userCode).
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_region_List", parameters)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetManagerShowroomList(ByVal user_code As String, ByVal str_location_type2 As String) As DataSet
        Try
            Dim ds As New DataSet

            'Implement stored procedure parameters
            Dim parameters(3) As SqlParameter
            parameters(0) = New SqlParameter("@userCode", user_code)
            parameters(1) = New SqlParameter("@loc_type", "S")
            parameters(2) = New SqlParameter("@loc_type2", str_location_type2)
            parameters(3) = New SqlParameter("@wksl", "")

            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_user_locations_view", parameters)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Get user Sales Rep List
    Public Function GetManagerSalesRepList(ByVal manager_code As String, ByVal manager_type As String) As DataSet
        Try
            Dim ds As DataSet

            'Implement stored procedure parameters
            Dim parameters(0) As SqlParameter
            parameters(0) = New SqlParameter("@userCode", manager_code)
            ' Only the manager code is passed; the stored procedure receives it as @userCode.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_salesRep_list", parameters)
            Return ds

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Get user Sales Rep List
    Public Function GetSalesRepList(ByVal zoneType As String, ByVal zoneCode As String) As DataSet
        Try
            ' Markers are read as in GetRegionList. A value equal to none of Cluster, Branch or
            ' Province falls through to the region query at the end.
            Dim Cluster As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Cluster")
            Dim Branch As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Branch")
            Dim Province As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Province")
            Dim Regoin As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Region")

            ' Sales reps are found by joining users to the regions they own, then narrowing
            ' regions by cluster through three subqueries. DISTINCT is needed because a rep owning
            ' regions R1 and R2 in the same cluster would otherwise appear twice.
            If zoneType = Cluster Then

                'To get Sales Reps list
                Dim sql As String = "SELECT	 DISTINCT  user_name ,user_code from tbl_mst_user,tbl_mst_region" + _
                " where user_code= tbl_mst_region.salesrep_code" + _
                " and region_code IN(select " + _
                "region_code  FROM tbl_mst_region WHERE province_code IN(SELECT	province_code FROM tbl_mst_province WHERE branch_code IN (SELECT branch_code FROM tbl_mst_branch WHERE cluster_code=@zoneCode ))) ORDER BY user_name"

                Dim parameters(0) As SqlParameter
                parameters(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
                Dim dt As DataSet
                dt = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters)


                'Return DataSet
                Return dt
            End If
            ' The innermost subquery returns the given branch code only if that branch exists in
            ' tbl_mst_branch, so an unknown branch yields an empty set.
            If zoneType = Branch Then


                'To get Sales Reps list
                Dim sql As String = "SELECT	 DISTINCT  user_name ,user_code from tbl_mst_user,tbl_mst_region" + _
               " where user_code= tbl_mst_region.salesrep_code " + _
               "and region_code IN(select region_code  FROM tbl_mst_region" + _
               " WHERE province_code IN(SELECT province_code FROM tbl_mst_province" + _
               " WHERE branch_code IN (SELECT branch_code FROM tbl_mst_branch WHERE branch_code=" + _
               "@zoneCode )))ORDER BY user_name "

                Dim parameters(0) As SqlParameter
                parameters(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
                Dim dt As DataSet
                dt = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters)


                'Return DataSet
                Return dt
            End If

            ' As with branches, the province must exist in tbl_mst_province for any reps to be
            ' returned.
            If zoneType = Province Then
                'To get Sales Reps list
                Dim sql As String = "SELECT	 DISTINCT user_name ,user_code from tbl_mst_user ,tbl_mst_region" + _
                       " where user_code=tbl_mst_region.salesrep_code" + _
                       " and region_code IN(select" + _
                       " region_code  FROM tbl_mst_region" + _
                       " WHERE province_code IN(SELECT province_code FROM tbl_mst_province" + _
                       " WHERE province_code=@zoneCode ))" + _
                       "ORDER BY user_name "

                Dim parameters(0) As SqlParameter
                parameters(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
                Dim dt As DataSet
                dt = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters)


                'Return DataSet
                Return dt
            End If


            'Other zone types are treated as a region
            Dim sql1 As String = "SELECT	 DISTINCT user_name ,user_code from tbl_mst_user ,tbl_mst_region" + _
                       " where user_code = tbl_mst_region.salesrep_code" + _
                       " and region_code =@zoneCode ORDER BY user_name"

            ' Any zoneType not matched above, including unknown values, reaches this query, which
            ' treats zoneCode as a region_code. Unlike the other overloads, this method therefore
            ' returns a DataSet, possibly empty, rather than Nothing.
            Dim parameters1(0) As SqlParameter
            parameters1(0) = New SqlParameter("@zoneCode", If(zoneCode, ""))
            Dim dt1 As DataSet
            dt1 = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql1, parameters1)


            'Return DataSet
            Return dt1


        Catch ex As Exception
            ' As elsewhere, errors from any of the four queries reach the caller unchanged in
            ' type.
            Throw ex
        End Try
    End Function

   

End Class
