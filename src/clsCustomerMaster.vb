''' <summary>
''' Holds one customer record in memory as private fields, each behind a Public read/write property
''' that returns or stores the field unchanged. The class does not validate, convert, persist or
''' link any value. Rules such as a required name, a well-formed phone number or a sensible date
''' order must be enforced by the code that fills or reads the object. Fields start as empty
''' strings, zero or a midnight Date, so a new instance can be read before it is populated. The
''' exception is region_code, which stays Nothing until it is set. Instances share no state, so each
''' customer needs its own object.
''' </summary>
Public Class clsCustomerMaster

    ''' <summary>
    ''' A new, unsaved instance reports 0 here. Code that treats 0 as "no code assigned yet"
    ''' therefore relies on 0 never being issued as a real customer code.
    ''' </summary>
    Private m_custm_code As Integer = 0
    Private m_custm_name As String = ""
    ''' <summary>
    ''' Each phone number is text, but its extension is an Integer. An extension of 0 looks the same
    ''' as no extension, and leading zeros are lost: an extension entered as "012" is stored as 12.
    ''' </summary>
    Private m_phone1 As String = ""
    Private m_ext1 As Integer = 0
    Private m_phone2 As String = ""
    Private m_ext2 As Integer = 0
    Private m_sex As String = ""
    ''' <summary>
    ''' Unlike the string fields around it, this one has no initializer, so it holds Nothing until
    ''' region_code is assigned. Calling a string method such as Trim on the unset value throws a
    ''' NullReferenceException.
    ''' </summary>
    Private m_region_code As String
    Private m_fax As String = ""
    Private m_address As String = ""
    Private m_subRegion As String = ""
    Private m_shopName As String = ""
    ''' <summary>
    ''' Has no initializer, but an Integer defaults to 0, so custm_class reads 0 on a new instance.
    ''' </summary>
    Private m_custm_class As Integer
    ''' <summary>
    ''' The string literal is converted to a Date when the object is built, which compiles only with
    ''' Option Strict Off. It supplies just a time of day, midnight. The other Date fields in this
    ''' class start from the same literal.
    ''' </summary>
    Private m_dob As Date = "12:00:00 AM"
    Private m_email_id As String = ""
    Private m_civil_id As String = ""
    Private m_club_nokia_id As String = ""
    ''' <summary>
    ''' Both values are whole numbers. When a Decimal or Double is assigned through implicit
    ''' conversion, VB rounds to the nearest integer with ties going to even, so 2.5 becomes 2 and
    ''' 3.5 becomes 4.
    ''' </summary>
    Private m_lty_point_acrd As Integer = 0
    Private m_lty_per_mult As Integer = 0
    ''' <summary>
    ''' Three fixed name/number pairs rather than a collection, so code handling them must address
    ''' cat1 to cat3 and cat_no1 to cat_no3 by name. The cat_no values are text, so leading zeros
    ''' are kept.
    ''' </summary>
    Private m_cat1 As String = ""
    Private m_cat_no1 As String = ""
    Private m_cat2 As String = ""
    Private m_cat_no2 As String = ""
    Private m_cat3 As String = ""
    Private m_cat_no3 As String = ""
    Private m_inv_ref As String = ""
    Private m_reg_dt As Date = "12:00:00 AM"
    Private m_lty_rst_dt As Date = "12:00:00 AM"
    Private m_last_pur_dt As Date = "12:00:00 AM"
    ''' <summary>
    ''' The created and updated pairs are independent of each other. Nothing stamps them
    ''' automatically, so they keep their defaults unless a caller sets them.
    ''' </summary>
    Private m_created_by As String = ""
    Private m_upd_by As String = ""
    Private m_upd_dt As Date = "12:00:00 AM"
    Private m_created_dt As Date = "12:00:00 AM"

    ''' <summary>
    ''' Five text attributes grouped under one prefix, all starting empty. Nothing keeps them
    ''' consistent with each other or with region_code and subRegion.
    ''' </summary>
    Private m_nokia_code As String = ""
    Private m_nokia_class As String = ""
    Private m_nokia_zone As String = ""
    Private m_nokia_city As String = ""
    Private m_nokia_province As String = ""

    Public Property region_code() As String
        Get
            Return m_region_code
        End Get
        Set(ByVal Value As String)
            m_region_code = Value
        End Set
    End Property
    Public Property custm_class() As Integer
        Get
            Return m_custm_class
        End Get
        Set(ByVal Value As Integer)
            m_custm_class = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the code does not load, reset or check any other field, so properties can be
    ''' assigned in any order.
    ''' </summary>
    Public Property custm_code() As Integer
        Get
            Return m_custm_code
        End Get
        Set(ByVal Value As Integer)
            m_custm_code = Value
        End Set
    End Property


    ''' <summary>
    ''' Stores the reference exactly as given. Assigning Nothing replaces the empty-string default,
    ''' and later reads then return Nothing; the same holds for every string property here.
    ''' </summary>
    Public Property custm_name() As String
        Get
            Return m_custm_name
        End Get
        Set(ByVal Value As String)
            m_custm_name = Value
        End Set
    End Property

    Public Property phone1() As String
        Get
            Return m_phone1
        End Get
        Set(ByVal Value As String)
            m_phone1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Under Option Strict Off, assigning the string "0123" stores 123, and a non-numeric string
    ''' throws InvalidCastException before the field changes.
    ''' </summary>
    Public Property ext1() As Integer
        Get
            Return m_ext1
        End Get
        Set(ByVal Value As Integer)
            m_ext1 = Value
        End Set
    End Property

    Public Property phone2() As String
        Get
            Return m_phone2
        End Get
        Set(ByVal Value As String)
            m_phone2 = Value
        End Set
    End Property

    Public Property ext2() As Integer
        Get
            Return m_ext2
        End Get
        Set(ByVal Value As Integer)
            m_ext2 = Value
        End Set
    End Property

    Public Property sex() As String
        Get
            Return m_sex
        End Get
        Set(ByVal Value As String)
            m_sex = Value
        End Set
    End Property
    ''' <summary>
    ''' No range check is made, so a birth date later than reg_dt or in the future is stored as
    ''' given.
    ''' </summary>
    Public Property dob() As Date
        Get
            Return m_dob
        End Get
        Set(ByVal Value As Date)
            m_dob = Value
        End Set
    End Property
    ''' <summary>
    ''' Not refreshed when another property changes; callers must stamp it themselves.
    ''' </summary>
    Public Property upd_dt() As Date
        Get
            Return m_upd_dt
        End Get
        Set(ByVal Value As Date)
            m_upd_dt = Value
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
    Public Property email_id() As String
        Get
            Return m_email_id
        End Get
        Set(ByVal Value As String)
            m_email_id = Value
        End Set
    End Property

    Public Property civil_id() As String
        Get
            Return m_civil_id
        End Get
        Set(ByVal Value As String)
            m_civil_id = Value
        End Set
    End Property

    Public Property club_nokia_id() As String
        Get
            Return m_club_nokia_id
        End Get
        Set(ByVal Value As String)
            m_club_nokia_id = Value
        End Set
    End Property

    ''' <summary>
    ''' With VB's default overflow checking, arithmetic that pushes this Integer past 2,147,483,647
    ''' throws OverflowException rather than wrapping around.
    ''' </summary>
    Public Property lty_point_acrd() As Integer
        Get
            Return m_lty_point_acrd
        End Get
        Set(ByVal Value As Integer)
            m_lty_point_acrd = Value
        End Set
    End Property

    Public Property lty_per_mult() As Integer
        Get
            Return m_lty_per_mult
        End Get
        Set(ByVal Value As Integer)
            m_lty_per_mult = Value
        End Set
    End Property




    Public Property cat1() As String
        Get
            Return m_cat1
        End Get
        Set(ByVal Value As String)
            m_cat1 = Value
        End Set
    End Property


    Public Property cat_no1() As String
        Get
            Return m_cat_no1
        End Get
        Set(ByVal Value As String)
            m_cat_no1 = Value
        End Set
    End Property


    Public Property cat2() As String
        Get
            Return m_cat2
        End Get
        Set(ByVal Value As String)
            m_cat2 = Value
        End Set
    End Property

    Public Property cat_no2() As String
        Get
            Return m_cat_no2
        End Get
        Set(ByVal Value As String)
            m_cat_no2 = Value
        End Set
    End Property

    Public Property cat3() As String
        Get
            Return m_cat3
        End Get
        Set(ByVal Value As String)
            m_cat3 = Value
        End Set
    End Property

    Public Property cat_no3() As String
        Get
            Return m_cat_no3
        End Get
        Set(ByVal Value As String)
            m_cat_no3 = Value
        End Set
    End Property


    Public Property inv_ref() As String
        Get
            Return m_inv_ref
        End Get
        Set(ByVal Value As String)
            m_inv_ref = Value
        End Set
    End Property

    ''' <summary>
    ''' reg_dt, lty_rst_dt and last_pur_dt are stored independently. Nothing requires reg_dt to
    ''' precede last_pur_dt or relates lty_rst_dt to either of them.
    ''' </summary>
    Public Property reg_dt() As Date
        Get
            Return m_reg_dt
        End Get
        Set(ByVal Value As Date)
            m_reg_dt = Value
        End Set
    End Property

    Public Property lty_rst_dt() As Date
        Get
            Return m_lty_rst_dt
        End Get
        Set(ByVal Value As Date)
            m_lty_rst_dt = Value
        End Set
    End Property
    Public Property last_pur_dt() As Date
        Get
            Return m_last_pur_dt
        End Get
        Set(ByVal Value As Date)
            m_last_pur_dt = Value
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
    Public Property upd_by() As String
        Get
            Return m_upd_by
        End Get
        Set(ByVal Value As String)
            m_upd_by = Value
        End Set
    End Property
    Public Property fax() As String
        Get
            Return m_fax
        End Get
        Set(ByVal Value As String)
            m_fax = Value
        End Set
    End Property
    ''' <summary>
    ''' shopName, address and subRegion are plain text with no length limit applied here, so any
    ''' truncation happens wherever the values are stored.
    ''' </summary>
    Public Property shopName() As String
        Get
            Return m_shopName
        End Get
        Set(ByVal Value As String)
            m_shopName = Value
        End Set
    End Property
    Public Property address() As String
        Get
            Return m_address
        End Get
        Set(ByVal Value As String)
            m_address = Value
        End Set
    End Property
    Public Property subRegion() As String
        Get
            Return m_subRegion
        End Get
        Set(ByVal Value As String)
            m_subRegion = Value
        End Set
    End Property

    ''' <summary>
    ''' The capitalised property name differs from its lower-case backing field, so a rename must
    ''' change both.
    ''' </summary>
    Public Property Nokia_code() As String
        Get
            Return m_nokia_code
        End Get
        Set(ByVal Value As String)
            m_nokia_code = Value
        End Set
    End Property
    Public Property Nokia_class() As String
        Get
            Return m_nokia_class
        End Get
        Set(ByVal Value As String)
            m_nokia_class = Value
        End Set
    End Property
    Public Property Nokia_zone() As String
        Get
            Return m_nokia_zone
        End Get
        Set(ByVal Value As String)
            m_nokia_zone = Value
        End Set
    End Property
    Public Property Nokia_city() As String
        Get
            Return m_nokia_city
        End Get
        Set(ByVal Value As String)
            m_nokia_city = Value
        End Set
    End Property
    Public Property Nokia_province() As String
        Get
            Return m_nokia_province
        End Get
        Set(ByVal Value As String)
            m_nokia_province = Value
        End Set
    End Property


End Class
