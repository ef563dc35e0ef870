''' <summary>
''' Carries one repair job's values as public fields, most starting as empty strings and both dates
''' as local time plus ten hours, and offers three format checks on mobile_psn, mobile_vfy and
''' billing_type.
''' </summary>
Public Class clsCSO
    Public worker_order_id As String = ""
    Public custm_name As String = ""
    Public custm_phone As String = ""
    Public mobile_slno As String = ""
    ''' <summary>
    ''' No initializer, so ValidVID returns False until this is set.
    ''' </summary>
    Public mobile_vfy As String
    Public mobile_psn As String = ""
    Public model_code As String = ""
    Public fcc_set As String = ""
    Public void_wty As String = ""
    Public labor_cost As Integer = 0
    Public spares_total_cost As Integer = 0
    Public line_no As String = ""
    Public strSymptomCode As String = ""
    Public strFaultcode As String = ""
    Public strPartcode As String = ""
    Public strKey_repair As String = ""
    Public strQty As String = ""
    Public spares_charge As String = ""
    Public CCT As String = ""
    Public repair_module As String = ""
    Public chargeable As String = ""
    Public show_in_bill As String = ""
    Public sw_ver_old As String = ""
    Public sw_ver_new As String = ""
    Public ser_code As String = ""
    Public ser_level As String = ""
    Public loc_code As String = ""
    Public wksp_code As String = ""
    Public shwLocCode As String = ""
    ''' <summary>
    ''' Each instance takes Date.Now plus ten hours when it is constructed; create_date and
    ''' deliv_date read the clock separately, so they can differ by a tick.
    ''' </summary>
    Public create_date As Date = Date.Now.AddHours(10)
    Public created_by As String = ""
    Public deliv_date As Date = Date.Now.AddHours(10)
    Public user_code As String = ""
    Public tech_code As String = ""
    Public strordno As String = ""
    Public strinvno As String = ""
    Public error_msg As String = ""
    Public billing_type As String = ""
    ''' <summary>
    ''' These three fields have no initializer and start as Nothing, not as empty strings.
    ''' </summary>
    Public tech_rmks As String
    Public quality_approved_sts As String
    Public rpt_problem As String
    ''' <summary>
    ''' True only for exactly nine characters, each a letter or digit by Unicode rules: "AB1234567"
    ''' passes, "AB123-567" fails on the hyphen, and the default empty string fails on length. There
    ''' is no Nothing check here, so mobile_psn must hold a string.
    ''' </summary>
    Public Function ValidPSN() As Boolean
        If Not Me.mobile_psn.Length = 9 Then Return False
        Dim i As Integer = 0
        For i = 0 To Me.mobile_psn.Length - 1
            If Not Char.IsDigit(Me.mobile_psn.Chars(i)) And Not Char.IsLetter(Me.mobile_psn.Chars(i)) Then Return False
        Next
        Return True
    End Function
    Public Function ValidVID() As Boolean
        If Me.mobile_vfy Is Nothing Then Return False
        ' Exactly four characters, all passing Char.IsDigit: "0412" passes, while "04a2" and "041"
        ' fail.
        If Not Me.mobile_vfy.Length = 4 Then Return False
        Dim i As Integer = 0
        For i = 0 To Me.mobile_vfy.Length - 1
            If Not Char.IsDigit(Me.mobile_vfy.Chars(i)) Then Return False
        Next
        Return True
    End Function
    Public Function ValidateBillingType() As Boolean
        If Me.billing_type Is Nothing Then Return False
        ' Only the single codes W, C or F pass; any other text, empty included, returns False.
        If Me.billing_type = "W" Or Me.billing_type = "C" Or Me.billing_type = "F" Then Return True
        Return False
    End Function
End Class
