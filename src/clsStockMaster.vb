''' <summary>
''' Data record for one stock item. Prices are held as strings, so no numeric check or rounding
''' happens here.
''' </summary>
Public Class clsStockMaster

    ''' <summary>
    ''' Most string fields get String.Empty at declaration, and the constructor is empty, so a new
    ''' record reads "" for them. The exceptions are noted where they are declared.
    ''' </summary>
    Private m_stk_code As String = String.Empty
    Private m_stk_desc As String = String.Empty
    Private m_cat_code As String = String.Empty
    Private m_model_code As String = String.Empty
    ''' <summary>
    ''' Assigning Nothing to a Decimal gives 0.
    ''' </summary>
    Private m_lty_per As Decimal = Nothing
    ''' <summary>
    ''' sel_price starts as "0" while the other price fields start empty, and sel_price2, sel_price3
    ''' and upd_by start as Nothing. Code that reads them must allow for all three.
    ''' </summary>
    Private m_sel_price As String = CStr(0)
    ''' <summary>
    ''' prmt_code and gp_price start as "" while sel_price starts as "0". A string comparison treats
    ''' "" and "0" as different values, even though both may mean no price.
    ''' </summary>
    Private m_prmt_code As String = String.Empty
    Private m_gp_price As String = String.Empty

    ''' <summary>
    ''' These three have no initializer, and the constructor does not set them, so they read back as
    ''' Nothing. String.IsNullOrEmpty covers both Nothing and "" in a single test.
    ''' </summary>
    Private m_sel_price2 As String
    Private m_sel_price3 As String
    Private m_upd_by As String
    Private m_cat_desc As String = String.Empty

    Private m_prmt_desc As String = String.Empty

    ''' <summary>
    ''' upd_dt and created_dt hold Date.MinValue until they are set.
    ''' </summary>
    Private m_upd_dt As Date
    Private m_created_by As String = String.Empty
    Private m_created_dt As Date
    ''' <summary>
    ''' The field is Short while its property is Integer. A stored value therefore always reads back
    ''' within -32768 to 32767.
    ''' </summary>
    Private m_status_code As Short
    ''' <summary>
    ''' active is free text. This record enforces no fixed set of values such as a yes/no flag.
    ''' </summary>
    Private m_active As String = String.Empty

    ''' <summary>
    ''' saving, source and shelf_price start as "" and, like the other prices, are not parsed or
    ''' checked as numbers.
    ''' </summary>
    Private m_saving As String = String.Empty
    Private m_source As String = String.Empty
    Private m_shelf_price As String = String.Empty
    ''' <summary>
    ''' These auto-properties have no initializer, so they start as Nothing rather than
    ''' String.Empty.
    ''' </summary>
    Public Property agent_price As String
    Public Property shw_price2 As String
    Public Property shw_price3 As String
    Public Property ws_price As String
    Public Property ws_price2 As String
    Public Property ws_price3 As String

    ''' <summary>
    ''' The property is Integer but the backing field is Short. Setting a value outside -32768 to
    ''' 32767, such as 40000, throws OverflowException.
    ''' </summary>
    Public Property status_code() As Integer
        Get
            ' The getter widens Short to Integer, and that conversion cannot fail.
            Return m_status_code
        End Get
        Set(ByVal value As Integer)
            ' If the narrowing conversion throws, the assignment never completes, so the field
            ' keeps its previous value.
            m_status_code = value
        End Set
    End Property


    Public Property upd_dt() As Date
        Get
            Return m_upd_dt
        End Get
        Set(ByVal value As Date)
            m_upd_dt = value
        End Set
    End Property

    ''' <summary>
    ''' upd_by starts as Nothing while created_by starts as "". The two audit names therefore differ
    ''' on a fresh record.
    ''' </summary>
    Public Property upd_by() As String
        Get
            Return m_upd_by
        End Get
        Set(ByVal value As String)
            m_upd_by = value
        End Set
    End Property

    Public Property created_by() As String
        Get
            Return m_created_by
        End Get
        Set(ByVal value As String)
            m_created_by = value
        End Set
    End Property
    ''' <summary>
    ''' created_dt and upd_dt are real Date values, unlike the price fields, which are stored as
    ''' text.
    ''' </summary>
    Public Property created_dt() As Date
        Get
            Return m_created_dt
        End Get
        Set(ByVal value As Date)
            m_created_dt = value
        End Set
    End Property

    Public Property cat_desc() As String
        Get
            Return m_cat_desc
        End Get
        Set(ByVal value As String)
            m_cat_desc = value
        End Set
    End Property

    Public Property prmt_desc() As String
        Get
            Return m_prmt_desc
        End Get
        Set(ByVal value As String)
            m_prmt_desc = value
        End Set
    End Property

    Public Property saving() As String
        Get
            Return m_saving
        End Get
        Set(ByVal value As String)
            m_saving = value
        End Set
    End Property

    Public Property shelf_price() As String
        Get
            Return m_shelf_price
        End Get
        Set(ByVal value As String)
            m_shelf_price = value
        End Set
    End Property
    Public Property source() As String
        Get
            Return m_source
        End Get
        Set(ByVal value As String)
            m_source = value
        End Set
    End Property

    ' Default constructor.
    Public Sub New()

    End Sub

    Public Property stk_code() As String
        Get
            Return m_stk_code
        End Get
        Set(ByVal value As String)
            m_stk_code = value
        End Set
    End Property
    Public Property stk_desc() As String
        Get
            Return m_stk_desc
        End Get
        Set(ByVal value As String)
            m_stk_desc = value
        End Set
    End Property

    ''' <summary>
    ''' lty_per is Decimal, so a fraction such as 0.1 is held exactly, without binary rounding. It
    ''' reads 0 until it is set.
    ''' </summary>
    Public Property lty_per() As Decimal
        Get
            Return m_lty_per
        End Get
        Set(ByVal value As Decimal)
            m_lty_per = value
        End Set
    End Property
    Public Property cat_code() As String
        Get
            Return m_cat_code
        End Get
        Set(ByVal value As String)
            m_cat_code = value
        End Set
    End Property
    Public Property model_code() As String
        Get
            Return m_model_code
        End Get
        Set(ByVal value As String)
            m_model_code = value
        End Set
    End Property

    ''' <summary>
    ''' sel_price returns "0" until it is set. Decimal.Parse("0") gives 0, while Decimal.Parse("")
    ''' on the other empty price fields throws FormatException, so parsing code must handle both
    ''' kinds of start value.
    ''' </summary>
    Public Property sel_price() As String
        Get
            Return m_sel_price
        End Get
        Set(ByVal value As String)
            m_sel_price = value
        End Set
    End Property
    ''' <summary>
    ''' On a new record sel_price2 returns Nothing. Calling a method such as Trim on that result
    ''' throws NullReferenceException.
    ''' </summary>
    Public Property sel_price2() As String
        Get
            Return m_sel_price2
        End Get
        Set(ByVal value As String)
            m_sel_price2 = value
        End Set
    End Property

    Public Property sel_price3() As String
        Get
            Return m_sel_price3
        End Get
        Set(ByVal value As String)
            m_sel_price3 = value
        End Set
    End Property

    Public Property prmt_code() As String
        Get
            Return m_prmt_code
        End Get
        Set(ByVal value As String)
            m_prmt_code = value
        End Set
    End Property

    ''' <summary>
    ''' gp_price is stored as given. No relation to sel_price or any other price is computed here.
    ''' </summary>
    Public Property gp_price() As String
        Get
            Return m_gp_price
        End Get
        Set(ByVal value As String)
            m_gp_price = value
        End Set
    End Property
    ''' <summary>
    ''' active returns "" on a new record, not a default flag value.
    ''' </summary>
    Public Property active() As String
        Get
            Return m_active
        End Get
        Set(ByVal value As String)
            m_active = value
        End Set
    End Property


End Class
