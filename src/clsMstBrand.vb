Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System
Imports System.Web
Imports System.Configuration

''' <summary>
''' Lists brands from tbl_mst_brand in several shapes and filters the full brand list against a code
''' string given to the constructor.
''' </summary>
Public Class clsMstBrand

    ''' <summary>
    ''' categories and brands are set only by the constructors; the parameterless constructor sets
    ''' both to an empty string.
    ''' </summary>
    Dim categories As String
    Dim brands As String
    '13.07.2010
    'To List the Permitted Brand
    Public Function listPermittedBrand(ByVal userCode As String, ByVal userRole As String) As DataSet
        Dim ds As New DataSet
        Try
            ' Loads every brand from spr_mst_brands, then keeps only rows whose brand_code appears
            ' in brands as a whole code.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_brands")

            Dim i As Integer = 0
            ' Delete marks rows as Deleted without removing them, so the index stays valid. When
            ' brands is empty, every row with a non-empty code is marked deleted.
            For i = 0 To ds.Tables(0).Rows.Count - 1

                If Not containsCode(brands, ds.Tables(0).Rows(i)("brand_code").ToString()) Then
                    ds.Tables(0).Rows(i).Delete()
                End If
            Next
            Return ds
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Listing Brands ")
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Returns True when code occurs in list as a whole token, meaning the characters next to it
    ''' are not letters or digits. This stops a short code from matching inside a longer one.
    ''' </summary>
    Private Function containsCode(ByVal list As String, ByVal code As String) As Boolean
        ' An empty code counts as present, so rows with an empty brand_code are never removed.
        If code.Length = 0 Then Return True
        Dim pos As Integer = list.IndexOf(code)
        While pos <> -1
            Dim afterIdx As Integer = pos + code.Length
            ' For example, list "AB,ABC" with code "ABC" gives pos 3; the character before it is a
            ' comma and afterIdx 6 equals the length, so the result is True.
            Dim okBefore As Boolean = (pos = 0) OrElse Not Char.IsLetterOrDigit(list(pos - 1))
            Dim okAfter As Boolean = (afterIdx >= list.Length) OrElse Not Char.IsLetterOrDigit(list(afterIdx))
            If okBefore AndAlso okAfter Then Return True
            ' The search restarts at pos + 1 so that later matches are tried after one fails the
            ' boundary check. For example, "AB" in "ABC,AB" fails at 0 because C follows it, then
            ' succeeds at 4.
            pos = list.IndexOf(code, pos + 1)
        End While
        Return False
    End Function

    Public Function listBrand() As DataSet
        '------------------------------------------------------------------------
        ' Purpose           :   It retrieves all the records of Brands Table with Joins 
        ' Return value      :   A reference to dataset containing the result
        ' Date handled      :   Jully 01,2010
        ' History           :   
        '------------------------------------------------------------------------
        Dim ds As New DataSet
        Try
            Dim strSql As String
            ' UNION adds one row with an empty brand_code and brand_desc to the brands and also
            ' removes duplicate rows. With no ORDER BY, the row order is left to the server.
            strSql = "select '' as brand_code ,'' as brand_desc union select brand_code,(brand_code + ' : ' + brand_name) as brand_desc from tbl_mst_brand"
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return ds
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Listing Brands ")
            Throw exp
        End Try
    End Function
    Public Function listBrandNew() As DataSet
        '------------------------------------------------------------------------
        ' Purpose           :   It retrieves all the records of Brands Table with Joins 
        ' Return value      :   A reference to dataset containing the result
        ' Date handled      :   Jully 01,2010
        ' History           :   
        '------------------------------------------------------------------------
        Dim ds As New DataSet
        Try
            Dim strSql As String
            ' Returns plain brand names without the code prefix, sorted by name.
            strSql = "select brand_code,brand_name from tbl_mst_brand order by brand_name"
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)
            Return ds
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Listing Brands ")
            Throw exp
        End Try
    End Function
    Public Function listBrandByCat(ByVal catCode As String) As DataSet
        '------------------------------------------------------------------------
        ' Purpose           :   It retrieves all the records of Brands Table with Joins 
        ' Return value      :   A reference to dataset containing the result
        ' Date handled      :   Jully 01,2010
        ' History           :   
        '------------------------------------------------------------------------
        Dim ds As New DataSet
        Try
            Dim strSql As String
            ' Finds brands through the category's stock rows: stock joins model on model_code, and
            ' model joins brand on brand_code. Only stock with active='Y' counts, and GROUP BY
            ' returns each brand once even when many stock rows share it.
            strSql = "select tbl_mst_brand.brand_code ,brand_name from tbl_mst_stock inner join tbl_gen_category on tbl_mst_stock.cat_code=tbl_gen_category.cat_code " & _
                    " inner join  tbl_mst_model on tbl_mst_stock.model_code=tbl_mst_model.model_code " & _
                    " inner join tbl_mst_brand on tbl_mst_brand.brand_code=tbl_mst_model.brand_code " & _
                    " where tbl_mst_stock.cat_code=@cat_code and tbl_mst_stock.active='Y' group by tbl_mst_brand.brand_code ,brand_name order by brand_name"
            Dim parms(0) As SqlParameter
            ' A Nothing catCode is sent as an empty string rather than as a null parameter value.
            parms(0) = New SqlParameter("@cat_code", If(catCode, ""))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, parms)
            Return ds
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Listing Brands ")
            Throw exp
        End Try
    End Function
    Public Sub New()
        categories = ""
        brands = ""
    End Sub
    ''' <summary>
    ''' Stores the code strings that listPermittedBrand filters against. brands must not be Nothing
    ''' whenever a row has a non-empty code, because containsCode then calls IndexOf on it.
    ''' </summary>
    Public Sub New(ByVal categories As String, ByVal brands As String)
        Me.brands = brands
        Me.categories = categories
    End Sub

End Class
