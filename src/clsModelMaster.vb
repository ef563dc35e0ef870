''' <summary>
''' Holds one model record as fields behind read/write properties that store and return values
''' unchanged. It carries a model code and description, a promotion code and description, ten
''' numbered stock code/description slots, brand and family text, and audit fields. The numbered
''' slots are fixed properties, not a collection, so code that walks them must name each one.
''' Nothing ties stk_codeN to stk_descN, or prmt_code to any promotion record; keeping those pairs
''' consistent is the callers' job.
''' </summary>
Public Class clsModelMaster

    Private m_model_code As String = String.Empty
    ''' <summary>
    ''' model_code_in and model_code_not_in are separate text slots. Nothing here parses them or
    ''' relates them to model_code.
    ''' </summary>
    Private m_model_code_in As String = String.Empty
    Private m_model_code_not_in As String = String.Empty
    Private m_model_desc As String = String.Empty
    Private m_model_cross_sel As String = String.Empty
    ''' <summary>
    ''' The Integer literal is converted to text under Option Strict Off, so prmt_code starts as
    ''' "0". Every other string here starts as String.Empty.
    ''' </summary>
    Private m_prmt_code As String = 0
    ''' <summary>
    ''' Slots 1 to 10 are independent. A gap, such as slot 3 empty while slot 4 is filled, is stored
    ''' as given.
    ''' </summary>
    Private m_stk_code1 As String = String.Empty
    Private m_stk_code2 As String = String.Empty
    Private m_stk_code3 As String = String.Empty
    Private m_stk_code4 As String = String.Empty
    Private m_stk_code5 As String = String.Empty
    Private m_stk_code6 As String = String.Empty
    Private m_stk_code7 As String = String.Empty
    Private m_stk_code8 As String = String.Empty
    Private m_stk_code9 As String = String.Empty
    Private m_stk_code10 As String = String.Empty
    Private m_stk_desc1 As String = String.Empty
    Private m_stk_desc2 As String = String.Empty
    Private m_stk_desc3 As String = String.Empty
    Private m_stk_desc4 As String = String.Empty
    Private m_stk_desc5 As String = String.Empty
    Private m_stk_desc6 As String = String.Empty
    Private m_stk_desc7 As String = String.Empty
    Private m_stk_desc8 As String = String.Empty
    Private m_stk_desc9 As String = String.Empty
    Private m_stk_desc10 As String = String.Empty


    Private m_prmt_desc As String = String.Empty
    Private m_upd_by As String = String.Empty
    ''' <summary>
    ''' No initializer, so both Date fields read as the DateTime minimum until assigned.
    ''' </summary>
    Private m_upd_dt As Date
    Private m_created_by As String = String.Empty
    Private m_created_dt As Date
    Private m_active As String = String.Empty
    ''' <summary>
    ''' brand_code and profamily are plain text with no lookup or check.
    ''' </summary>
    Private m_brand_code As String = String.Empty
    Private m_profamily As String = String.Empty

    ''' <summary>
    ''' Setting this property has no effect on model_code or model_code_not_in.
    ''' </summary>
    Public Property model_code_in() As String
        Get
            Return m_model_code_in
        End Get
        Set(ByVal Value As String)
            m_model_code_in = Value
        End Set
    End Property

    Public Property model_code_not_in() As String
        Get
            Return m_model_code_not_in
        End Get
        Set(ByVal Value As String)
            m_model_code_not_in = Value
        End Set
    End Property

    Public Property model_code() As String
        Get
            Return m_model_code
        End Get
        Set(ByVal Value As String)
            m_model_code = Value
        End Set
    End Property

    Public Property model_desc() As String
        Get
            Return m_model_desc
        End Get
        Set(ByVal Value As String)
            m_model_desc = Value
        End Set
    End Property

    ''' <summary>
    ''' Free text; nothing checks it against existing model codes.
    ''' </summary>
    Public Property model_cross_sel() As String
        Get
            Return m_model_cross_sel
        End Get
        Set(ByVal Value As String)
            m_model_cross_sel = Value
        End Set
    End Property

    ''' <summary>
    ''' Text, unlike clsPromotionMaster.prmt_code, which is an Integer. Assigning 15 from there
    ''' stores "15". Converting back to an Integer throws InvalidCastException for non-numeric text,
    ''' and the "0" default converts to 0.
    ''' </summary>
    Public Property prmt_code() As String
        Get
            Return m_prmt_code
        End Get
        Set(ByVal Value As String)
            m_prmt_code = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of any promotion record, so it does not follow changes to a promotion's
    ''' own description.
    ''' </summary>
    Public Property prmt_desc() As String
        Get
            Return m_prmt_desc
        End Get
        Set(ByVal Value As String)
            m_prmt_desc = Value
        End Set
    End Property

    ''' <summary>
    ''' The first of the ten stock slots. Clearing it does not shift later slots down.
    ''' </summary>
    Public Property stk_code1() As String
        Get
            Return m_stk_code1
        End Get
        Set(ByVal Value As String)
            m_stk_code1 = Value
        End Set
    End Property

    Public Property stk_code2() As String
        Get
            Return m_stk_code2
        End Get
        Set(ByVal Value As String)
            m_stk_code2 = Value
        End Set
    End Property

    Public Property stk_code3() As String
        Get
            Return m_stk_code3
        End Get
        Set(ByVal Value As String)
            m_stk_code3 = Value
        End Set
    End Property

    Public Property stk_code4() As String
        Get
            Return m_stk_code4
        End Get
        Set(ByVal Value As String)
            m_stk_code4 = Value
        End Set
    End Property

    Public Property stk_code5() As String
        Get
            Return m_stk_code5
        End Get
        Set(ByVal Value As String)
            m_stk_code5 = Value
        End Set
    End Property

    Public Property stk_code6() As String
        Get
            Return m_stk_code6
        End Get
        Set(ByVal Value As String)
            m_stk_code6 = Value
        End Set
    End Property
    Public Property stk_code7() As String
        Get
            Return m_stk_code7
        End Get
        Set(ByVal Value As String)
            m_stk_code7 = Value
        End Set
    End Property

    Public Property stk_code8() As String
        Get
            Return m_stk_code8
        End Get
        Set(ByVal Value As String)
            m_stk_code8 = Value
        End Set
    End Property

    Public Property stk_code9() As String
        Get
            Return m_stk_code9
        End Get
        Set(ByVal Value As String)
            m_stk_code9 = Value
        End Set
    End Property

    ''' <summary>
    ''' The highest slot. There is no eleventh, so a model needing more than ten stock entries
    ''' cannot hold them all in this object.
    ''' </summary>
    Public Property stk_code10() As String
        Get
            Return m_stk_code10
        End Get
        Set(ByVal Value As String)
            m_stk_code10 = Value
        End Set
    End Property

    ''' <summary>
    ''' Paired with stk_code1 only by number; setting one never fills or clears the other.
    ''' </summary>
    Public Property stk_desc1() As String
        Get
            Return m_stk_desc1
        End Get
        Set(ByVal Value As String)
            m_stk_desc1 = Value
        End Set
    End Property

    Public Property stk_desc2() As String
        Get
            Return m_stk_desc2
        End Get
        Set(ByVal Value As String)
            m_stk_desc2 = Value
        End Set
    End Property

    Public Property stk_desc3() As String
        Get
            Return m_stk_desc3
        End Get
        Set(ByVal Value As String)
            m_stk_desc3 = Value
        End Set
    End Property

    Public Property stk_desc4() As String
        Get
            Return m_stk_desc4
        End Get
        Set(ByVal Value As String)
            m_stk_desc4 = Value
        End Set
    End Property

    Public Property stk_desc5() As String
        Get
            Return m_stk_desc5
        End Get
        Set(ByVal Value As String)
            m_stk_desc5 = Value
        End Set
    End Property

    Public Property stk_desc6() As String
        Get
            Return m_stk_desc6
        End Get
        Set(ByVal Value As String)
            m_stk_desc6 = Value
        End Set
    End Property
    Public Property stk_desc7() As String
        Get
            Return m_stk_desc7
        End Get
        Set(ByVal Value As String)
            m_stk_desc7 = Value
        End Set
    End Property

    Public Property stk_desc8() As String
        Get
            Return m_stk_desc8
        End Get
        Set(ByVal Value As String)
            m_stk_desc8 = Value
        End Set
    End Property

    Public Property stk_desc9() As String
        Get
            Return m_stk_desc9
        End Get
        Set(ByVal Value As String)
            m_stk_desc9 = Value
        End Set
    End Property

    ''' <summary>
    ''' The last description slot, matching stk_code10.
    ''' </summary>
    Public Property stk_desc10() As String
        Get
            Return m_stk_desc10
        End Get
        Set(ByVal Value As String)
            m_stk_desc10 = Value
        End Set
    End Property

    Public Property upd_by() As String
        Get
            Return m_upd_by
        End Get
        Set(ByVal Value As String)
            m_upd_by = Value
        End Set
    End Property

    Public Property upd_dt() As Date
        Get
            Return m_upd_dt
        End Get
        Set(ByVal Value As Date)
            m_upd_dt = Value
        End Set
    End Property

    Public Property created_by() As String
        Get
            Return m_created_by
        End Get
        Set(ByVal Value As String)
            m_created_by = Value
        End Set
    End Property

    Public Property created_dt() As Date
        Get
            Return m_created_dt
        End Get
        Set(ByVal Value As Date)
            m_created_dt = Value
        End Set
    End Property

    ''' <summary>
    ''' Free text; allowed values are not defined here.
    ''' </summary>
    Public Property active() As String
        Get
            Return m_active
        End Get
        Set(ByVal Value As String)
            m_active = Value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any string, including Nothing, which replaces the String.Empty default.
    ''' </summary>
    Public Property brand_code() As String
        Get
            Return m_brand_code
        End Get
        Set(ByVal Value As String)
            m_brand_code = Value
        End Set
    End Property

    Public Property profamily() As String
        Get
            Return m_profamily
        End Get
        Set(ByVal Value As String)
            m_profamily = Value
        End Set
    End Property

End Class
