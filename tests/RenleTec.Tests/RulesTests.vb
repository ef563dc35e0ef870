Imports System.Web.UI.WebControls

Public Class CommonFunctionsTests

    <Fact>
    Public Sub FormatsAndInvertsDates()
        ' InvertDateMonth reads a slash date as month/day/year and returns it as day/month/year
        ' with zero-padded parts, so "3/7/2014" becomes "07/03/2014". An ISO-style "2014-03-07" is
        ' returned unchanged.
        Harness.Run(Sub()
                        Assert.Equal("07/03/2014", clsCommonFunctions.InvertDateMonth("3/7/2014"))
                        Assert.Equal("12/11/2014", clsCommonFunctions.InvertDateMonth("11/12/2014"))
                        Assert.Equal("2014-03-07", clsCommonFunctions.InvertDateMonth("2014-03-07"))
                        ' FormatDateText always gives dd/MM/yyyy. The date literal #3/7/2014# is 7
                        ' March, so it prints "07/03/2014".
                        Assert.Equal("07/03/2014", clsCommonFunctions.FormatDateText(#3/7/2014#))
                        Assert.Equal("25/12/2014", clsCommonFunctions.FormatDateText(#12/25/2014#))
                        Assert.Equal("07/03/2014 01:05 PM", clsCommonFunctions.FormatDateTimeText(#3/7/2014 1:05:09 PM#))
                        Assert.Equal("07/03/2014 12:30 AM", clsCommonFunctions.FormatDateTimeText(#3/7/2014 12:30:00 AM#))
                        Assert.Equal("07/03/2014 12:00 PM", clsCommonFunctions.FormatDateTimeText(#3/7/2014 12:00:00 PM#))
                        Assert.Equal("10/03/2014 11:45 AM", clsCommonFunctions.FormatDateTimeText(#3/10/2014 11:45:00 AM#))
                    End Sub)
    End Sub

    <Fact>
    Public Sub GivesFirstAndLastDayOfTheMonth()
        Harness.Run(Sub()
                        Assert.Equal(#3/1/2014#, clsCommonFunctions.FirstDayOfTheMonth(3, 2014))
                        Assert.Equal(#12/1/2014#, clsCommonFunctions.FirstDayOfTheMonth(12, 2014))
                        ' The February cases check the leap-year rule: 2012 ends on the 29th and
                        ' 2014 ends on the 28th.
                        Assert.Equal(#2/29/2012#, clsCommonFunctions.LastDayOfTheMonth(2, 2012))
                        Assert.Equal(#2/28/2014#, clsCommonFunctions.LastDayOfTheMonth(2, 2014))
                        Assert.Equal(#12/31/2014#, clsCommonFunctions.LastDayOfTheMonth(12, 2014))
                    End Sub)
    End Sub

    <Fact>
    Public Sub CheckNullBlanksTheUnsetDate()
        Harness.Run(Sub()
                        ' CheckNull returns an empty string for Nothing, which is the default
                        ' DateTime. Any other date comes back exactly as CStr would format it.
                        Assert.Equal("", clsCommonFunctions.CheckNull(Nothing))
                        Assert.Equal(CStr(#3/7/2014#), clsCommonFunctions.CheckNull(#3/7/2014#))
                    End Sub)
    End Sub

    <Fact>
    Public Sub BindsDropDownFromConfigurationAndSelectsTheValue()
        Harness.Run(Sub()
                        ' The pre-existing "old" item must be gone after binding. The list then
                        ' holds exactly two entries: the first has value "1", and the entry with
                        ' text "CASH" becomes the selected one.
                        Dim list As New DropDownList
                        list.Items.Add("old")
                        clsCommonFunctions.BindDrpListData(list, "cashcustomer", "cashcustomer", "CASH")
                        Assert.Equal(2, list.Items.Count)
                        Assert.Equal("1", list.Items(0).Value)
                        Assert.Equal("CASH", list.Items(1).Text)
                        Assert.Equal(1, list.SelectedIndex)
                    End Sub)
    End Sub

    <Fact>
    Public Sub SelectDistinctGivesSortedDistinctValues()
        Harness.Run(Sub()
                        Dim table As New DataTable
                        table.Columns.Add("loc_code", GetType(String))
                        table.Columns.Add("qty", GetType(Integer))
                        ' The input holds duplicates and is out of order, so the result must show
                        ' both de-duplication and ascending sorting.
                        For Each code As String In New String() {"S02", "S01", "S02", "W01", "S01"}
                            table.Rows.Add(code, 1)
                        Next
                        ' The result keeps only the named column, so the qty column is dropped.
                        Dim result As DataTable = clsCommonFunctions.SelectDistinct(table, "loc_code")
                        Assert.Equal(1, result.Columns.Count)
                        Assert.Equal(New Object() {"S01", "S02", "W01"}, result.Select().Select(Function(r) r(0)).ToArray())
                    End Sub)
    End Sub

    <Fact>
    Public Sub TextHelpers()
        Harness.Run(Sub()
                        ' ReplaceSingleQuote turns an apostrophe into a backtick.
                        ' ReplaceWithSingleQuote collapses a doubled apostrophe back into a single
                        ' one.
                        Assert.Equal("O`Brien", clsCommonFunctions.ReplaceSingleQuote("O'Brien"))
                        Assert.Equal("O'Brien", clsCommonFunctions.ReplaceWithSingleQuote("O''Brien"))
                        ' ReplaceHtmlForView pads the angle brackets with spaces so the tags show
                        ' as text. WrapText adds a space after each comma.
                        Assert.Equal("< b >bold< /b >", clsCommonFunctions.ReplaceHtmlForView("<b>bold</b>"))
                        Assert.Equal("a, b, c", clsCommonFunctions.WrapText("a,b,c"))
                        Assert.Equal("a b/c:d&e", clsCommonFunctions.UrlDecode("a%20b%2Fc%3Ad%26e"))
                        ' IsolateNumeric keeps only the digits, so "A123-45678" gives "12345678".
                        ' The next line shows that an input with only three digits yields an empty
                        ' string.
                        Assert.Equal("12345678", clsCommonFunctions.IsolateNumeric("A123-45678"))
                        Assert.Equal("", clsCommonFunctions.IsolateNumeric("A123"))
                        Assert.Equal("Repaired", clsCommonFunctions.swap_status_str(clsCommonFunctions.Repaired))
                    End Sub)
    End Sub

    <Fact>
    Public Sub NumberHelpers()
        Harness.Run(Sub()
                        ' setDecimals truncates rather than rounds: 12.3456 gives 12.34, not
                        ' 12.35. It pads 12.3 to 12.30, but a whole 12 stays "12" and zero stays
                        ' "0".
                        Assert.Equal("12.34", clsCommonFunctions.setDecimals(12.3456D, 2).ToString())
                        Assert.Equal("12.30", clsCommonFunctions.setDecimals(12.3D, 2).ToString())
                        Assert.Equal("12", clsCommonFunctions.setDecimals(12D, 2).ToString())
                        Assert.Equal("0", clsCommonFunctions.setDecimals(0D, 3))
                        ' ValidateAmount allows at most the given number of decimal places: three
                        ' places pass with a limit of 3 and fail with a limit of 2. Fourteen
                        ' integer digits pass, fifteen fail, and an empty string fails.
                        Assert.True(clsCommonFunctions.ValidateAmount("12345.678", 3))
                        Assert.False(clsCommonFunctions.ValidateAmount("12345.678", 2))
                        Assert.True(clsCommonFunctions.ValidateAmount("12345678901234", 3))
                        Assert.False(clsCommonFunctions.ValidateAmount("123456789012345", 3))
                        Assert.False(clsCommonFunctions.ValidateAmount("", 3))
                    End Sub)
    End Sub

End Class

Public Class LoyaltyTests

    <Fact>
    Public Sub SaleEarnsPointsThatRedeemForMoney()
        Harness.Run(Sub()
                        ' Two units at 12.5 give 25, and discount type 1 treats "10" as a percent,
                        ' so the price is 25 − 2.5 = 22.5.
                        Dim price As Decimal = clsShowroom.FinalValue(2, 12.5D, "10", 1)
                        Assert.Equal(22.5D, price)
                        ' EarnedPoints takes the first argument as a percentage of the amount: 10%
                        ' of 22.5 is 2.25, which gives 2 points. TotalPoints then adds these to
                        ' the prior 120.
                        Dim earned As Integer = clsShowroom.EarnedPoints(10, price)
                        Assert.Equal(2, earned)
                        Dim total As Integer = clsShowroom.TotalPoints(120, earned)
                        Assert.Equal(122, total)
                        ' Each point is worth 0.01, so 122 points redeem for 1.22.
                        Assert.Equal(1.22D, clsShowroom.RedeemKD(total, 0.01D))
                        ' The expected 72 equals the 122 points minus the 0.5 being spent at 0.01
                        ' per point, which is 50 points.
                        Assert.Equal(72, clsShowroom.LoyaltyPointsAccured(clsShowroom.KDAvailable(total, 0.01D), 0.5D, 0.01D, total))
                    End Sub)
    End Sub

    <Fact>
    Public Sub HalfPointRoundsUp()
        Harness.Run(Sub()
                        ' A result of exactly .5 rounds up: 10% of 25 is 2.5, giving 3. The other
                        ' cases are 2.4 giving 2, 2.7 giving 3, and 5% of 100 giving 5.
                        Assert.Equal(3, clsShowroom.EarnedPoints(10, 25D))
                        Assert.Equal(5, clsShowroom.EarnedPoints(10, 45D))
                        Assert.Equal(2, clsShowroom.EarnedPoints(10, 24D))
                        Assert.Equal(3, clsShowroom.EarnedPoints(10, 27D))
                        Assert.Equal(5, clsShowroom.EarnedPoints(5, 100D))
                    End Sub)
    End Sub

    <Fact>
    Public Sub DiscountIsAnAmountOrAPercent()
        Harness.Run(Sub()
                        ' Two units at 10.5 make 21. Type 0 subtracts "3" as an amount (18), and
                        ' type 1 takes 10% (18.9). A non-numeric discount or type 2 leaves the
                        ' full 21.
                        Assert.Equal(18D, clsShowroom.FinalValue(2, 10.5D, "3", 0))
                        Assert.Equal(18.9D, clsShowroom.FinalValue(2, 10.5D, "10", 1))
                        Assert.Equal(21D, clsShowroom.FinalValue(2, 10.5D, "none", 0))
                        Assert.Equal(21D, clsShowroom.FinalValue(2, 10.5D, "3", 2))
                    End Sub)
    End Sub

End Class

Public Class RepairOrderChecksTests

    <Fact>
    Public Sub ChecksSerialVerificationAndBillingType()
        Harness.Run(Sub()
                        ' This order passes all three checks: a nine-character PSN, a four-digit
                        ' verification code, and billing type "W". Billing type "C" is also
                        ' accepted.
                        Dim order As New clsCSO With {.mobile_psn = "AB1234567", .mobile_vfy = "0420", .billing_type = "W"}
                        Assert.True(order.ValidPSN())
                        Assert.True(order.ValidVID())
                        Assert.True(order.ValidateBillingType())
                        order.billing_type = "C"
                        Assert.True(order.ValidateBillingType())
                    End Sub)
    End Sub

    <Fact>
    Public Sub RefusesBadValues()
        Harness.Run(Sub()
                        ' A hyphen in the PSN or an eight-character PSN is rejected. A letter in
                        ' the verification code or a fifth digit is rejected. Billing type "X" is
                        ' rejected.
                        Assert.False(New clsCSO With {.mobile_psn = "AB12-4567"}.ValidPSN())
                        Assert.False(New clsCSO With {.mobile_psn = "AB123456"}.ValidPSN())
                        Assert.False(New clsCSO With {.mobile_vfy = "04a0"}.ValidVID())
                        Assert.False(New clsCSO With {.mobile_vfy = "04200"}.ValidVID())
                        Assert.False(New clsCSO With {.billing_type = "X"}.ValidateBillingType())
                    End Sub)
    End Sub

End Class
