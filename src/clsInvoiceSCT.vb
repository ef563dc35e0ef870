''' <summary>
''' Summary description for clsInvoiceSCT
''' </summary>
Public Class clsInvoiceSCT


    ''' <summary>
    ''' Every String field starts as String.Empty and every Integer as 0, so a new instance reads as
    ''' blank rather than Nothing; only an explicit assignment of Nothing through a property changes
    ''' that, since no setter checks its value.
    ''' </summary>
    Private sct_id As String = String.Empty
    Private tb_job As String = String.Empty
    Private tb_last As String = String.Empty
    Private tb_father_name As String = String.Empty
    Private tb_fname As String = String.Empty
    ''' <summary>
    ''' Backs the gender property; the value is stored as given, with no check against a fixed set
    ''' of choices.
    ''' </summary>
    Private ddl_gender As String = String.Empty 'Determine Gender'
    ''' <summary>
    ''' Birth, start and end dates are kept as text, so no parsing or format check happens here and
    ''' whatever string a caller sets is returned unchanged.
    ''' </summary>
    Private tb_birth_date As String = String.Empty
    Private tb_birth_place As String = String.Empty
    Private tb_nationalaty As String = String.Empty
    Private tb_civil As String = String.Empty
    Private tb_email As String = String.Empty
    Private tb_district As String = String.Empty
    Private tb_address_details As String = String.Empty
    Private tb_box As String = String.Empty
    Private tb_modem As String = String.Empty
    Private tb_sn As String = String.Empty
    Private tb_mac As String = String.Empty
    Private tb_area As String = String.Empty
    Private tb_st_name As String = String.Empty
    Private tb_reg_no As String = String.Empty
    Private tb_start_dt As String = String.Empty
    Private tb_end_dt As String = String.Empty
    Private tb_type As String = String.Empty
    Private tb_loc_code As String = String.Empty
    Private tb_custm_code As String = String.Empty
    ''' <summary>
    ''' These six values are Integer, so each holds a whole number from -2,147,483,648 to
    ''' 2,147,483,647; a caller converting text, such as a ten-digit number above that range, must
    ''' handle the conversion failure before assigning.
    ''' </summary>
    Private tb_floor_no As Integer = 0
    Private tb_no_blog As Integer = 0
    Private tb_blog_no As Integer = 0
    Private tb_fax As Integer = 0
    Private tb_mobile As Integer = 0
    Private tb_telephone As Integer = 0


    ''' <summary>
    ''' The public name differs from its field: sct_id_no reads and writes sct_id, so a search for
    ''' one name will not find the other.
    ''' </summary>
    Public Property sct_id_no() As String
        Get
            Return sct_id
        End Get
        Set(ByVal value As String)
            sct_id = value
        End Set
    End Property



    ''' <summary>
    ''' loc_code and custm_code are plain text codes; nothing here checks them against any list, so
    ''' a lookup that uses them depends on what the caller assigned.
    ''' </summary>
    Public Property loc_code() As String
        Get
            Return tb_loc_code
        End Get
        Set(ByVal value As String)
            tb_loc_code = value
        End Set
    End Property


    Public Property custm_code() As String
        Get
            Return tb_custm_code
        End Get
        Set(ByVal value As String)
            tb_custm_code = value
        End Set
    End Property


    ''' <summary>
    ''' floor_no defaults to 0, so an unset floor cannot be told apart from an explicit 0 by reading
    ''' this property.
    ''' </summary>
    Public Property floor_no() As Integer
        Get
            Return tb_floor_no
        End Get
        Set(ByVal value As Integer)
            tb_floor_no = value
        End Set
    End Property

    ''' <summary>
    ''' no_blog and blog_no have separate fields; setting one leaves the other unchanged.
    ''' </summary>
    Public Property no_blog() As Integer
        Get
            Return tb_no_blog
        End Get
        Set(ByVal value As Integer)
            tb_no_blog = value
        End Set
    End Property

    Public Property blog_no() As Integer
        Get
            Return tb_blog_no
        End Get
        Set(ByVal value As Integer)
            tb_blog_no = value
        End Set
    End Property

    ''' <summary>
    ''' fax, mobile and telephone return 0 when never set, so a check for a missing number has to
    ''' test for 0, not for Nothing.
    ''' </summary>
    Public Property fax() As Integer
        Get
            Return tb_fax
        End Get
        Set(ByVal value As Integer)
            tb_fax = value
        End Set
    End Property

    Public Property mobile() As Integer
        Get
            Return tb_mobile
        End Get
        Set(ByVal value As Integer)
            tb_mobile = value
        End Set
    End Property

    Public Property telephone() As Integer
        Get
            Return tb_telephone
        End Get
        Set(ByVal value As Integer)
            tb_telephone = value
        End Set
    End Property


    Public Property type() As String
        Get
            Return tb_type
        End Get
        Set(ByVal value As String)
            tb_type = value
        End Set
    End Property

    Public Property job() As String
        Get
            Return tb_job
        End Get
        Set(ByVal value As String)
            tb_job = value
        End Set
    End Property

    Public Property last() As String
        Get
            Return tb_last
        End Get
        Set(ByVal value As String)
            tb_last = value
        End Set
    End Property

    Public Property father_name() As String
        Get
            Return tb_father_name
        End Get
        Set(ByVal value As String)
            tb_father_name = value
        End Set
    End Property

    Public Property fname() As String
        Get
            Return tb_fname
        End Get
        Set(ByVal value As String)
            tb_fname = value
        End Set
    End Property

    ''' <summary>
    ''' Returns ddl_gender as stored; an empty string means it was never set or was set to empty.
    ''' </summary>
    Public Property gender() As String
        Get
            Return ddl_gender
        End Get
        Set(ByVal value As String)
            ddl_gender = value
        End Set
    End Property

    ''' <summary>
    ''' birth_date comes back as the same text that was set, so any date comparison or age
    ''' calculation must parse it first.
    ''' </summary>
    Public Property birth_date() As String
        Get
            Return tb_birth_date
        End Get
        Set(ByVal value As String)
            tb_birth_date = value
        End Set
    End Property

    Public Property birth_place() As String
        Get
            Return tb_birth_place
        End Get
        Set(ByVal value As String)
            tb_birth_place = value
        End Set
    End Property
    Public Property nationalaty() As String
        Get
            Return tb_nationalaty
        End Get
        Set(ByVal value As String)
            tb_nationalaty = value
        End Set
    End Property

    Public Property civil() As String
        Get
            Return tb_civil
        End Get
        Set(ByVal value As String)
            tb_civil = value
        End Set
    End Property

    Public Property email() As String
        Get
            Return tb_email
        End Get
        Set(ByVal value As String)
            tb_email = value
        End Set
    End Property

    Public Property district() As String
        Get
            Return tb_district
        End Get
        Set(ByVal value As String)
            tb_district = value
        End Set
    End Property


    Public Property address_details() As String
        Get
            Return tb_address_details
        End Get
        Set(ByVal value As String)
            tb_address_details = value
        End Set
    End Property



    Public Property box() As String
        Get
            Return tb_box
        End Get
        Set(ByVal value As String)
            tb_box = value
        End Set
    End Property


    Public Property modem() As String
        Get
            Return tb_modem
        End Get
        Set(ByVal value As String)
            tb_modem = value
        End Set
    End Property


    Public Property sn() As String
        Get
            Return tb_sn
        End Get
        Set(ByVal value As String)
            tb_sn = value
        End Set
    End Property


    ''' <summary>
    ''' mac is free text; no format or length is enforced here.
    ''' </summary>
    Public Property mac() As String
        Get
            Return tb_mac
        End Get
        Set(ByVal value As String)
            tb_mac = value
        End Set
    End Property
    Public Property area() As String
        Get
            Return tb_area
        End Get
        Set(ByVal value As String)
            tb_area = value
        End Set
    End Property

    Public Property st_name() As String
        Get
            Return tb_st_name
        End Get
        Set(ByVal value As String)
            tb_st_name = value
        End Set
    End Property


    ''' <summary>
    ''' reg_no is held as text, so any leading zeros or separators a caller includes are kept as
    ''' typed.
    ''' </summary>
    Public Property reg_no() As String
        Get
            Return tb_reg_no
        End Get
        Set(ByVal value As String)
            tb_reg_no = value
        End Set
    End Property

    ''' <summary>
    ''' start_dt and end_dt are independent strings; nothing enforces that end_dt falls after
    ''' start_dt, and comparing them as strings orders only by characters, e.g. "10/01" sorts before
    ''' "9/30".
    ''' </summary>
    Public Property start_dt() As String
        Get
            Return tb_start_dt
        End Get
        Set(ByVal value As String)
            tb_start_dt = value
        End Set
    End Property

    ''' <summary>
    ''' An empty end_dt and one that was never assigned look the same to a reader.
    ''' </summary>
    Public Property end_dt() As String
        Get
            Return tb_end_dt
        End Get
        Set(ByVal value As String)
            tb_end_dt = value
        End Set
    End Property


End Class
