''' <summary>
''' Defines two independent record holders. clsGenCategory wraps a single category code.
''' clsLoyaltyMasterDef pairs a category code with a Decimal lty_per plus audit and active fields.
''' Both expose plain read/write properties with no validation. Nothing in either class links one to
''' the other, so matching them by cat_code is left to callers.
''' </summary>
Public Class clsGenCategory
    Private m_cat_code As String = ""
    Public Property cat_code() As String
        Get
            Return m_cat_code
        End Get
        Set(ByVal Value As String)
            m_cat_code = Value
        End Set
    End Property

End Class

''' <summary>
''' Each instance holds one cat_code and one lty_per. Keeping one instance per category is not
''' enforced here.
''' </summary>
Public Class clsLoyaltyMasterDef
    Private m_cat_code As String = ""
    ''' <summary>
    ''' Decimal stores base-ten fractions exactly, so 2.5 round-trips without binary rounding error.
    ''' No range is checked, so negative values and values above 100 are accepted.
    ''' </summary>
    Private m_lty_per As Decimal = 0
    Private m_upd_by As String = ""
    ''' <summary>
    ''' The Date fields have no initializer and read as the DateTime minimum until assigned.
    ''' </summary>
    Private m_upd_dt As Date
    Private m_created_by As String = ""
    Private m_created_dt As Date
    Private m_active As String = ""

    Public Property created_dt() As Date
        Get
            Return m_created_dt
        End Get
        Set(ByVal Value As Date)
            m_created_dt = Value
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
    Public Property cat_code() As String
        Get
            Return m_cat_code
        End Get
        Set(ByVal Value As String)
            m_cat_code = Value
        End Set
    End Property

    Public Property lty_per() As Decimal
        Get
            Return m_lty_per
        End Get
        Set(ByVal Value As Decimal)
            m_lty_per = Value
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
    Public Property active() As String
        Get
            Return m_active
        End Get
        Set(ByVal Value As String)
            m_active = Value
        End Set
    End Property
End Class
