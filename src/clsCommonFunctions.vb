' Shared helpers for an ASP.NET service-workflow application: code tables held as enums and string
' constants, role checks on user-type codes, text and date formatting, number rounding and
' checking, drop-down list filling, and error logging. Every member is Shared and keeps no state
' between calls, so the methods can be called in any order. The role checks compare against the
' UserType_ codes, and swap_status_str turns the single-letter repair codes below into names.
' setDecimals passes its work to setdcp through a flag that says how to finish the text.
' BindDrpListData and LogError read their inputs from application settings.
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.IO

Public NotInheritable Class clsCommonFunctions
    Public Const CONST_DEFAULTDATE As String = "12:00:00 AM"
    Public Const CONST_DEFAULT_DATE As String = "01/01/0001"


    ' Common functions 
    Enum SOAlertDate
        Technician = 2
        Supervisor = 3
        CallCenter = 1
        Quality = 2
        IMETechnician = 2

    End Enum

    Enum Modules
        Masters = 1
        Showroom = 2
        ServiceCentre = 3
        Stores = 4
    End Enum
    ''' <summary>
    ''' For values 1 to 19, each member name is spelled exactly like the SerDept_ constant of the
    ''' same name, so a member's ToString matches that constant. Quality_Waiting, Logistics_Waiting
    ''' and Stores_General have no matching constant.
    ''' </summary>
    Enum ServiceStatus
        Showroom = 1
        ForwardDriver = 2
        Logistics_In = 3
        Technician = 4
        Technician_Rejected = 5
        Supervisor = 6
        ChangeTechnician = 7
        CallCenter = 8
        Stores = 9
        EMI_Technician = 10
        Quality = 11
        Logistics_Out = 12
        ReturnDriver = 13
        Finished_Showroom = 14
        Closed = 15
        IMETechnician = 16
        Change_Workshop = 17
        Closed_Forcibly = 18
        Technican_Allocated = 19
        Quality_Waiting = 20
        Logistics_Waiting = 21
        Stores_General = 22
    End Enum

    ''' <summary>
    ''' Status and Active both map to 0/1 flags and can be used interchangeably where only the
    ''' number is stored.
    ''' </summary>
    Enum Status
        InActive = 0
        Active = 1
    End Enum

    Enum Active
        No = 0
        Yes = 1
    End Enum

    Public Const SerDept_Showroom = "Showroom"
    Public Const SerDept_ForwardDriver = "ForwardDriver"
    Public Const SerDept_Logistics_In = "Logistics_In"
    Public Const SerDept_Technician = "Technician"
    Public Const SerDept_Technician_Rejected = "Technician_Rejected"
    Public Const SerDept_Supervisor = "Supervisor"
    Public Const SerDept_ChangeTechnician = "ChangeTechnician"
    Public Const SerDept_CallCenter = "CallCenter"
    Public Const SerDept_Stores = "Stores"
    Public Const SerDept_EMI_Technician = "EMI_Technician"
    Public Const SerDept_Quality = "Quality"
    Public Const SerDept_Logistics_Out = "Logistics_Out"
    Public Const SerDept_ReturnDriver = "ReturnDriver"
    Public Const SerDept_Finished_Showroom = "Finished_Showroom"
    Public Const SerDept_Closed = "Closed"
    Public Const SerDept_IMETechnician = "IMETechnician"
    Public Const SerDept_Change_Workshop = "Change_Workshop"
    Public Const SerDept_Closed_Forcibly = "Closed_Forcibly"
    Public Const SerDept_Technican_Allocated = "Technican_Allocated"

    Public Const BiilingType_FULLCHARGE = "Full Charge"
    Public Const BiilingType_WARRANTY = "Warranty"
    Public Const BiilingType_WARRANTY_WITH_CHARGE = "Warranty With Charge"
    Public Const LocType_Showroom = "S"
    Public Const LocType_Workshop = "W"
    Public Const LocType_Stores = "G"

    ''' <summary>
    ''' Each role check below compares against one of these codes. StoreKeeper and MobileStoreKeeper
    ''' share "U009", so they cannot be told apart by code.
    ''' </summary>
    Public Const UserType_Admin = "U001"
    Public Const UserType_Acer_Admin = "U055"
    Public Const UserType_Manager = "U002"
    Public Const UserType_Supervisor = "U003"
    Public Const UserType_V_Supervisor = "U048"
    Public Const UserType_Acer_Supervisor = "U054"
    Public Const UserType_SalesExecutive = "U004"
    Public Const UserType_Logistics = "U005"
    Public Const UserType_V_Logistics = "U052"
    Public Const UserType_Dedicated_Logistics = "U053"
    Public Const UserType_Technicians = "U006"
    Public Const UserType_Acer_Technicians = "U056"
    Public Const UserType_V_Technicians = "U051"
    Public Const UserType_Quality = "U007"
    Public Const UserType_V_Quality = "U049"
    Public Const UserType_Callcenter = "U008"
    Public Const UserType_StoreKeeper = "U009"
    Public Const UserType_V_StoreKeeper = "U050"
    Public Const UserType_SpareStoreKeeper = "U029"
    Public Const UserType_MobileStoreKeeper = "U009"
    Public Const UserType_IMETechnicians = "U010"
    Public Const UserType_ESDUser = "U011"
    Public Const UserType_ServiceToolUser = "U012"
    Public Const UserType_ClusterManger = "U022"
    Public Const UserType_BranchManager = "U023"
    Public Const UserType_ProvinceManager = "U024"
    Public Const UserType_RegionManager = "U025"
    Public Const UserType_Spare_Distributor = "U074"

    ''' <summary>
    ''' Single-letter codes are stored for a quality result, and the Qlty_ names below are their
    ''' readable forms.
    ''' </summary>
    Public Const Quality_Tested_Ok = "P"
    Public Const Quality_Rejected_Failed = "F"
    Public Const Quality_Customer_donot_Agree = "A" '06/05/2014
    Public Const Quality_Cannot_be_fixed = "C" '06/05/2014
    Public Const Quality_Transfer_workshop = "T" '06/05/2014

    Public Const Qlty_Tested_Ok = "Tested_OK"
    Public Const Qlty_Rejected_Failed = "Rejected_Failed"
    Public Const Qlty_Customer_donot_Agree = "Customer_donot_Agree"
    Public Const Qlty_Cannot_be_fixed = "Cannot_be_fixed" '411
    Public Const Qlty_Transfer_workshop = "Transfer_workshop"

    ''Groups with NI vlaues
    Public Const GroupDef_Employee_Designation As String = "empd"
    Public Const GroupDef_Callcenter As String = "call"
    Public Const GroupDef_CustomerCategories As String = "cust"
    Public Const GroupDef_Newspaper As String = "newp"
    Public Const GroupDef_PaymentCards As String = "payc"
    Public Const GroupDef_SymptomCode As String = "symp"
    Public Const GroupDef_Faultcode As String = "falt"
    Public Const GroupDef_CostCenter As String = "cost"
    Public Const GroupDef_UserType As String = "user"
    Public Const GroupDef_Attachments As String = "attc"
    Public Const GroupDef_QualityChecklist As String = "qlty"
    Public Const GroupDef_IscalaCustomerCode As String = "icus"
    Public Const GroupDef_WareHouseCode As String = "wrcd"

    ''Inventory Categories (MG table)
    Public Const CategoryCode_MOBILE As String = "00"
    Public Const CategoryCode_ACCESSORIES As String = "01"
    Public Const CategoryCode_MOBILE_SPARES As String = "02"
    Public Const CategoryCode_OTHER_COMMUNICATION_SERVICES As String = "03"
    Public Const CategoryCode_OTHER_COMMUNICATION_PRODUCTS As String = "04"
    Public Const CategoryCode_TELEPHONE_LINES As String = "05"
    Public Const CategoryCode_PREPAID_LINES As String = "06"
    Public Const CategoryCode_PAGERS As String = "07"
    Public Const CategoryCode_PAGER_LINE_TRANSFER As String = "08"
    Public Const CategoryCode_AGILANT_PRODUCTS As String = "09"
    Public Const CategoryCode_WARRANTY_SOLD As String = "10"
    Public Const CategoryCode_MAINTENANCE_LABOUR As String = "11"
    Public Const CategoryCode_WORKSHOP_COMPONENT As String = "12"
    Public Const CategoryCode_SPARES_INCOME As String = "13"
    Public Const CategoryCode_RENTAL_INCOME As String = "15"
    Public Const CategoryCode_DISCOUNT_MOBILE As String = "17"
    Public Const CategoryCode_DISCOUNT_ACCESSORIES As String = "18"
    Public Const CategoryCode_PROMOTERS_DISCOUNT As String = "19"
    Public Const CategoryCode_DISCOUNT_MANTENANCE As String = "20"
    Public Const CategoryCode_PALM_PRODUCT As String = "22"
    Public Const CategoryCode_PROJECT_BDD_PRODUCTS As String = "23"
    Public Const CategoryCode_SOFTWARES As String = "24"
    Public Const CategoryCode_INTANGIBLE_PRODUCT As String = "30"


    Public Const Workshop_level_Normal = "1"
    Public Const Workshop_level_Small = "2"
    ''Stocks
    Public Const Mobile_Salable As String = "SL"
    Public Const Mobile_Loaner As String = "LO"
    Public Const Mobile_Loaner_Issued As String = "LI"
    Public Const Mobile_Swap As String = "SW" ' swap 
    Public Const Mobile_Service As String = "SR" 'under service
    Public Const Mobile_Sold As String = "SO"
    Public Const Mobile_Stolen As String = "ST"
    Public Const Mobile_Adjust As String = "AD"

    Public Const Transaction_reciept As String = "R"
    Public Const Transaction_transfer As String = "T"
    Public Const Transaction_adjustment As String = "A"
    Public Const Transaction_salesinvoice As String = "I"
    Public Const Transaction_salesreturn As String = "C"
    Public Const Transaction_serviceorder As String = "O"
    Public Const Transaction_serviceinvoice As String = "S"
    Public Const Transaction_gsmservices As String = "G"
    Public Const Transaction_requisition As String = "Q"
    Public Const Transaction_customer As String = "U"

    ''' <summary>
    ''' These letters are the inputs that swap_status_str recognises.
    ''' </summary>
    Public Const TobeRepair As String = "R"
    Public Const Repaired As String = "P"
    Public Const Cannot_be_fixed As String = "C" '411
    Public Const Swap As String = "S"
    Public Const Defect As String = "D"
    Public Const No_Prpblem As String = "N"

    ''' <summary>
    ''' Each recognised letter gives its name, except "C", which gives the Qlty_Cannot_be_fixed
    ''' text. The match is case-sensitive, so "r" and any unknown code give two spaces rather than
    ''' an empty string.
    ''' </summary>
    Public Shared Function swap_status_str(ByVal sts As String) As String
        If sts.Equals("R") Then
            Return "TobeRepair"
        End If

        If sts.Equals("P") Then
            Return "Repaired"
        End If

        If sts.Equals("C") Then '411
            Return Qlty_Cannot_be_fixed '411
        End If '411

        If sts.Equals("S") Then
            Return "Swap"
        End If

        If sts.Equals("D") Then
            Return "Defect"
        End If

        If sts.Equals("N") Then
            Return "No_Prpblem"
        End If
        Return "  "
    End Function

    ''' <summary>
    ''' The role checks that follow each return True for exactly one code. For example,
    ''' IsAdmin("U055") is False even though U055 is also an admin code.
    ''' </summary>
    Public Shared Function IsAdmin(ByVal sUserType As String) As Boolean

        If sUserType = UserType_Admin Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function IsManager(ByVal sUserType As String) As Boolean

        If sUserType = UserType_Manager Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Shared Function IsClusterManager(ByVal sUserType As String) As Boolean
        If sUserType = UserType_ClusterManger Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function IsBranchManager(ByVal sUserType As String) As Boolean
        If sUserType = UserType_BranchManager Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function IsProvinceManager(ByVal sUserType As String) As Boolean
        If sUserType = UserType_ProvinceManager Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function IsRegionManager(ByVal sUserType As String) As Boolean
        If sUserType = UserType_RegionManager Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function IsSupervisor(ByVal sUserType As String) As Boolean

        If sUserType = UserType_Supervisor Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Shared Function IsSalesExecutive(ByVal sUserType As String) As Boolean

        If sUserType = UserType_SalesExecutive Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Swaps each apostrophe for a backtick, so "O'Neil" becomes "O`Neil".
    ''' </summary>
    Public Shared Function ReplaceSingleQuote(ByVal strText As String) As String

        strText = strText.Replace("'", "`")
        Return strText

    End Function

    ''' <summary>
    ''' Puts a space after "&lt;" and before "&gt;", so "&lt;b&gt;" becomes "&lt; b &gt;", which a
    ''' browser then shows as text instead of reading it as a tag.
    ''' </summary>
    Public Shared Function ReplaceHtmlForView(ByVal strText As String) As String

        strText = strText.Replace("<", "< ")
        strText = strText.Replace(">", " >")
        Return strText

    End Function

    ''' <summary>
    ''' Turns doubled apostrophes back into single ones, so "O''Neil" becomes "O'Neil". Both an
    ''' empty string and Nothing compare equal to "" in VB, so either one comes back as a single
    ''' space.
    ''' </summary>
    Public Shared Function ReplaceWithSingleQuote(ByVal strText As String) As String


        If strText = "" Then
            strText = " "
        End If

        strText = strText.Replace("''", "'")
        Return strText

    End Function

    ''' <summary>
    ''' Adds a space after every comma, so "a,b,c" becomes "a, b, c" and a long list gets places
    ''' where it can break.
    ''' </summary>
    Public Shared Function WrapText(ByVal sStr As String) As String

        sStr = Replace(sStr, ",", ", ")
        Return sStr

    End Function

    ''' <summary>
    ''' Builds a one-column table of distinct values from FieldName. The rows are sorted by that
    ''' field, and a row is added only when its lowercased text differs from the value kept last.
    ''' Because the comparison uses lowercased text, "Abc" and "abc" count as one value and the
    ''' first form met is kept. Because only neighbours in the sorted order are compared, a value is
    ''' dropped only when it sits next to its match.
    ''' </summary>
    Public Shared Function SelectDistinct(ByVal SourceTable As DataTable, ByVal FieldName As String) As DataTable

        Dim Row As DataRow
        Dim lastValue As Object = Nothing
        Dim dt As New DataTable


        dt.Columns.Add(FieldName, SourceTable.Columns(FieldName).DataType)


        For Each Row In SourceTable.Select("", FieldName)

            If IsNothing(lastValue) Then
                lastValue = Row(FieldName)
                dt.Rows.Add(New Object() {lastValue})
            Else
                ' Both sides are passed as strings, so a DBNull becomes "" here and is merged with
                ' empty-string values.
                If Not ColumnEqual(lastValue.ToString.ToLower, Row(FieldName).ToString.ToLower()) Then
                    lastValue = Row(FieldName)
                    dt.Rows.Add(New Object() {lastValue})
                End If
            End If

        Next


        Return dt
    End Function

    ''' <summary>
    ''' Two DBNulls count as equal and a single DBNull counts as unequal. Other values are compared
    ''' with Equals, which also checks the type, so the Integer 1 and the String "1" are not equal.
    ''' </summary>
    Public Shared Function ColumnEqual(ByVal A As Object, ByVal B As Object) As Boolean

        If IsDBNull(A) And IsDBNull(B) Then
            Return True
        End If

        If IsDBNull(A) Or IsDBNull(B) Then
            Return False
        End If

        Return B.Equals(A)

    End Function

    ''' <summary>
    ''' Reads two comma-separated lists from application settings: strConfigVal holds the item
    ''' values and strConfigCap the captions, paired by position. The caption list must have at
    ''' least as many entries as the value list, or the lookup by index fails. The list is cleared
    ''' first, so Items(iLoop) is always the item just added, and it is selected when its value
    ''' equals strSelText.
    ''' </summary>
    Public Shared Sub BindDrpListData(ByRef objDrpList As DropDownList, ByVal strConfigCap As String, ByVal strConfigVal As String, ByVal strSelText As String)

        Dim iLoop As Integer
        Dim arrValue() As String = ConfigurationSettings.AppSettings(strConfigVal).Split(",")
        Dim arrCaption() As String = ConfigurationSettings.AppSettings(strConfigCap).Split(",")

        objDrpList.Items.Clear()

        With objDrpList
            For iLoop = LBound(arrValue) To UBound(arrValue)
                .Items.Add(New ListItem(arrCaption(iLoop), arrValue(iLoop)))
                If arrValue(iLoop) = strSelText Then
                    .Items(iLoop).Selected = True
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Appends a block to the file named by the LogFileName setting, and File.AppendText creates
    ''' that file if it is missing. The block holds a timestamp, the message and the source, each
    ''' prefixed with "  :", and ends with a dashed line.
    ''' </summary>
    Public Shared Function LogError(ByVal sLogMessage As String, ByVal sSource As String)
        Dim sLogFile As String
        sLogFile = ConfigurationSettings.AppSettings.Get("LogFileName")
        Dim sw As StreamWriter = File.AppendText(sLogFile)

        sw.Write(vbCrLf + "Log Entry : ")

        ' The timestamp is the server's local time plus 10 hours, so 02:00 local time is logged as
        ' 12:00.
        sw.WriteLine("{0} {1}", DateTime.Now.AddHours(10).ToLongTimeString(), DateTime.Now.AddHours(10).ToLongDateString())


        sw.WriteLine("  :")
        sw.WriteLine("  :{0}", sLogMessage)
        sw.WriteLine("  :")

        ' Write to the file:
        sw.WriteLine("  :{0}", sSource)
        sw.WriteLine("-------------------------------")

        ' Update the underlying file.
        sw.Flush()
        ' Close the stream:
        sw.Close()
    End Function

    ''' <summary>
    ''' Formats a date as dd/MM/yyyy with a zero-padded day and month, so 5 March 2014 gives
    ''' "05/03/2014". The year is not padded, so year 900 gives "/900".
    ''' </summary>
    Public Shared Function FormatDateText(ByVal dtDate As Date) As String

        Dim nDay, nMonth, nYear As Integer
        Dim sDate As String = ""

        If Not IsDBNull(dtDate) Then

            nDay = Day(dtDate)
            nMonth = Month(dtDate)
            nYear = Year(dtDate)

            If Len(CStr(nDay)) > 1 Then
                sDate = nDay
            Else
                sDate = "0" & nDay
            End If

            If Len(CStr(nMonth)) > 1 Then
                sDate = sDate & "/" & nMonth
            Else
                sDate = sDate & "/0" & nMonth
            End If

            sDate = sDate & "/" & nYear
        End If

        Return sDate

    End Function

    ''' <summary>
    ''' Swaps the first two slash-separated parts and zero-pads both, and leaves the third part
    ''' unchanged, so "5/3/2014" gives "03/05/2014". Blank input, or input without "/", comes back
    ''' unchanged. Input with a slash needs at least three parts, or arrDate(2) is out of range.
    ''' </summary>
    Public Shared Function InvertDateMonth(ByVal sDate As String) As String

        Dim arrDate, sVal

        If Trim(sDate) = "" Or InStr(sDate, "/") = 0 Then
            Return sDate
        End If

        arrDate = Split(sDate, "/")

        If Len(arrDate(1)) = 1 Then
            sVal = "0" & arrDate(1)
        Else
            sVal = arrDate(1)
        End If


        If Len(arrDate(0)) = 1 Then
            sVal = sVal & "/0" & arrDate(0)
        Else
            sVal = sVal & "/" & arrDate(0)
        End If

        sVal = sVal & "/" & arrDate(2)

        Return sVal

    End Function

    ''' <summary>
    ''' Same date part as FormatDateText, followed by a 12-hour time without seconds. 13:07 gives
    ''' "01:07 PM", 00:05 gives "12:05 AM" and 12:30 gives "12:30 PM".
    ''' </summary>
    Public Shared Function FormatDateTimeText(ByVal dtDate As Date) As String

        Dim nDay, nMonth, nYear As Integer
        Dim nHrs, nMin, nSec As Integer
        Dim sDate As String = ""

        Dim strNoon As String
        Dim strHrs As String
        Dim strMin As String

        If Not IsDBNull(dtDate) Then

            nDay = Day(dtDate)
            nMonth = Month(dtDate)
            nYear = Year(dtDate)
            nHrs = Hour(dtDate)
            nMin = Minute(dtDate)
            nSec = Second(dtDate)

            If Len(CStr(nDay)) > 1 Then
                sDate = nDay
            Else
                sDate = "0" & nDay
            End If

            If Len(CStr(nMonth)) > 1 Then
                sDate = sDate & "/" & nMonth
            Else
                sDate = sDate & "/0" & nMonth
            End If

            sDate = sDate & "/" & nYear

            If nHrs >= 12 Then
                strNoon = " PM"
                If nHrs > 12 Then
                    nHrs = nHrs - 12
                End If
            Else
                If nHrs = 0 Then
                    nHrs = 12
                End If
                strNoon = " AM"
            End If

            strHrs = nHrs
            strMin = nMin
            If Len(Trim(strHrs)) = 1 Then
                strHrs = "0" & strHrs
            End If
            If Len(Trim(strMin)) = 1 Then
                strMin = "0" & strMin
            End If

            sDate = sDate & " " & strHrs & ":" & strMin & strNoon


        End If

        Return sDate

    End Function

    ''' <summary>
    ''' The string "12:00:00 AM" converts to a time-only Date, which is the default Date value (1
    ''' January 0001, midnight). So an unset date returns an empty string, and any other date is
    ''' turned into text using the current culture.
    ''' </summary>
    Public Shared Function CheckNull(ByVal dtDate As Date) As String

        If dtDate = CONST_DEFAULTDATE Then
            Return String.Empty
        Else
            Return dtDate
        End If

    End Function

    ''' <summary>
    ''' Starts from 1 January 1900 and adds (Year - 1900) years to reach 1 January of Year. It then
    ''' adds Month months and takes one month back. For Month=3 and Year=2014 this goes 1/1/2014,
    ''' then 1/4/2014, then 1/3/2014. A Month outside 1 to 12 rolls into the next or previous year.
    ''' </summary>
    Public Shared Function FirstDayOfTheMonth(ByVal Month As Integer, ByVal Year As Integer) As Date
        Return DateAdd(DateInterval.Month, -1, DateAdd(DateInterval.Month, Month, DateAdd(DateInterval.Year, Year - 1900, #1/1/1900#)))
    End Function

    ''' <summary>
    ''' Same route as FirstDayOfTheMonth, but takes one day back from the first of the next month.
    ''' For Month=3 and Year=2014 this gives 31/3/2014, and Month=12 gives 31/12/2014.
    ''' </summary>
    Public Shared Function LastDayOfTheMonth(ByVal Month As Integer, ByVal Year As Integer) As Date
        Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, Month, DateAdd(DateInterval.Year, Year - 1900, #1/1/1900#)))
    End Function

    ''' <summary>
    ''' The replacements run one after another, so the result of one can be matched again by a later
    ''' one. For example, "%252F" becomes "%2F" at the %25 step and then "/" further down. Both "+"
    ''' and "%20" become a space, and any escape not listed here is left as it is.
    ''' </summary>
    Public Shared Function UrlDecode(encodeUrl) As String


        Dim decodeUrl
        decodeUrl = Replace(encodeUrl, "%2520", " ")
        decodeUrl = Replace(decodeUrl, "%2526", "&")
        decodeUrl = Replace(decodeUrl, "%25", "%")
        decodeUrl = Replace(decodeUrl, "%20", " ")
        decodeUrl = Replace(decodeUrl, "%26", "&")
        decodeUrl = Replace(decodeUrl, "%3A", ":")
        decodeUrl = Replace(decodeUrl, "%2F", "/")
        decodeUrl = Replace(decodeUrl, "+", " ")
        decodeUrl = Replace(decodeUrl, "%2E", ".")
        decodeUrl = Replace(decodeUrl, "%2D", "-")
        decodeUrl = Replace(decodeUrl, "%5B", "[")
        decodeUrl = Replace(decodeUrl, "%5D", "]")
        decodeUrl = Replace(decodeUrl, "%5F", "_")
        decodeUrl = Replace(decodeUrl, "%28", "(")
        decodeUrl = Replace(decodeUrl, "%29", ")")
        decodeUrl = Replace(decodeUrl, "%27", "'")
        decodeUrl = Replace(decodeUrl, "%2C", ",")
        decodeUrl = Replace(decodeUrl, "%3F", "?")
        decodeUrl = Replace(decodeUrl, "%3D", "=")
        Return decodeUrl

    End Function

    ''' <summary>
    ''' The first list becomes each item's shown text and the second its value, which is the
    ''' opposite order from BindDrpListData. The caption list must have at least as many entries as
    ''' the value list.
    ''' </summary>
    Public Shared Sub DropDownListItem(ByRef wddlContorl As DropDownList, ByVal strCommaSeperatedValues As String, ByVal strCommaSeperatedCaptions As String)

        Dim iLoop As Integer

        Dim arrValue() As String = strCommaSeperatedValues.Split(",")
        Dim arrCaption() As String = strCommaSeperatedCaptions.Split(",")

        wddlContorl.Items.Clear()

        With wddlContorl
            For iLoop = LBound(arrValue) To UBound(arrValue)
                .Items.Add(New ListItem(arrValue(iLoop), arrCaption(iLoop)))
            Next
        End With

    End Sub

    ''' <summary>
    ''' Adds each year from startyear to endyear inclusive, with the same text and value. When
    ''' startyear is greater than endyear, the list ends up empty.
    ''' </summary>
    Public Shared Sub DropDownYearsList(ByRef wddlContorl As DropDownList, ByVal startyear As Integer, ByVal endyear As Integer)

        Dim i As Integer

        wddlContorl.Items.Clear()

        With wddlContorl
            For i = startyear To endyear
                .Items.Add(New ListItem(i, i))
            Next
        End With

    End Sub

    ''' <summary>
    ''' Cuts (does not round) the value to intdcp decimal places, or pads it with zeros to that many
    ''' places. The value is found to have a fraction by looking for "." in its text form, so that
    ''' text must use a period. For 12.3456 with intdcp 2: n=3, strDec="3456" and Mid keeps "12.34".
    ''' For 12.3: strDec="3", Flag=1 and tmpPos=1, so setdcp adds one zero and gives 12.30. For 12:
    ''' there is no ".", Flag=2 and the text stays "12". A result of zero is returned as the string
    ''' "0".
    ''' </summary>
    Public Shared Function setDecimals(ByVal decVal As Decimal, ByVal intdcp As Short)
        Dim n As Short
        Dim tmpPos As Short
        Dim Flag As Short
        Dim strDec As String
        Dim intMulti As Double


        ' Decimals in input
        Flag = 0
        decVal = decVal.ToString()
        If InStr(1, decVal, ".", CompareMethod.Text) > 0 Then
            intMulti = System.Math.Pow(10, intdcp)
            strDec = intMulti.ToString()
            ' Multiplying and dividing by the same power of ten leaves the value as it was, apart
            ' from the round trip through Double.
            decVal = Convert.ToString(Convert.ToDouble(Convert.ToDecimal(decVal)) * CDbl(strDec) / CDbl(strDec))
            n = InStr(1, decVal, ".", CompareMethod.Text)
            If n > 0 Then
                strDec = Mid$(decVal, n + 1, Len(decVal))
                If Len(strDec) < intdcp Then
                    Flag = 1
                    tmpPos = Len(strDec)
                Else
                    decVal = Mid$(decVal, 1, n + intdcp)
                End If
            Else
                Flag = 2
            End If
        Else
            Flag = 2
        End If

        decVal = setdcp(decVal.ToString(), intdcp, Flag, tmpPos)
        If decVal = 0 Then
            setDecimals = "0"
        Else
            setDecimals = Convert.ToDecimal(decVal)
        End If

    End Function
    ''' <summary>
    ''' Finishes the text built by setDecimals. With intFlag 1 it appends (intdcp - intLen) zeros,
    ''' so "12.3" with intdcp 2 and intLen 1 gives "12.30". With intFlag 2, text that is not numeric
    ''' or is blank becomes "0". With any other flag the text is returned unchanged.
    ''' </summary>
    Public Shared Function setdcp(ByVal strVal As String, ByVal intdcp As Short, ByVal intFlag As Short, ByVal intLen As Short) As String
        Dim strValTemp As String
        Do While intLen < intdcp
            intLen = intLen + 1
            strValTemp = strValTemp & "0"
        Loop

        If intFlag = 2 Then
            If Not IsNumeric(strVal) Then
                strVal = "0"
            Else
                If strVal.ToString.Trim = String.Empty Then
                    strVal = "0"
                End If
                strVal = strVal
            End If
        ElseIf intFlag = 1 Then
            strVal = strVal & strValTemp
        End If
        setdcp = strVal
    End Function
    ''' <summary>
    ''' Accepts at most 18 characters, with at most 14 before the first "." and at most dcp after
    ''' it. The characters are not checked for being digits. For "12345.678" with dcp 2, the whole
    ''' part "12345" passes but the fraction "678" has 3 digits, so the result is False. Empty input
    ''' gives False.
    ''' </summary>
    Public Shared Function ValidateAmount(ByVal AmountValue As String, ByVal dcp As Int32) As Boolean
        ValidateAmount = False
        If AmountValue.Length > 0 And AmountValue.Length <= 18 Then
            Dim intPos As Integer
            Dim strUnit As String
            Dim strDcp As String
            If InStr(1, AmountValue, ".", CompareMethod.Text) > 0 Then
                intPos = InStr(1, AmountValue, ".", CompareMethod.Text)
                strUnit = Mid(AmountValue, 1, intPos - 1)
                strDcp = Mid(AmountValue, intPos + 1, AmountValue.Length)
                If strUnit.Length <= 14 Then
                    ValidateAmount = True
                Else
                    ValidateAmount = False
                End If

                If strDcp.Length <= dcp And ValidateAmount Then
                    ValidateAmount = True
                Else
                    ValidateAmount = False
                End If

            Else
                If AmountValue.Length <= 14 Then
                    ValidateAmount = True
                End If
            End If
        End If
    End Function

    Public Shared Function GetHelpFileName(ByVal strCurrentFilePath As String) As String

        Dim strLength As String = ""
        ' The first "." anywhere in the path must come after "ZENVATRA_Includes/". Otherwise
        ' the length is negative and Substring throws.
        strLength = strCurrentFilePath.Substring(InStr(strCurrentFilePath, "ZENVATRA_Includes/"), InStr(strCurrentFilePath, ".") - InStr(strCurrentFilePath, "ZENVATRA_Includes/"))
        ' Keeps what follows the last "/", so the example above returns "page.", with its period.
        strLength = Right(strLength, (strLength.Length() - InStrRev(strLength, "/")))
        Return strLength
    End Function

    ''' <summary>
    ''' Joins the characters at positions 1 to 3 and 5 to 9 (counting from 0), so "A123-45678" gives
    ''' "12345678". Input shorter than 10 characters, or Nothing, makes Substring throw, and the
    ''' catch then returns "".
    ''' </summary>
    Public Shared Function IsolateNumeric(ByVal id As String) As String
        Try
            Return id.Substring(1, 3) + id.Substring(5, 5)
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
