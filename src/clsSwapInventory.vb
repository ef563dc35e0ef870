''' <summary>
''' Carries five String values: mobile_slno, loc_name, box_no, model_code and repair_status_type.
''' Each starts as "" and is stored or returned unchanged by its property. It holds a location name
''' rather than the loc_code used by the order and estimate classes.
''' </summary>
Public Class clsSwapInventory
    Private m_mobile_slno As String
    Private m_loc_name As String
    Private m_box_no As String
    Private m_model_code As String
    ''' <summary>
    ''' repair_status_type is free text; no set of allowed values is enforced here.
    ''' </summary>
    Private m_repair_status_type As String

    ''' <summary>
    ''' Every field is set to "", so no property of a new instance returns Nothing.
    ''' </summary>
    Sub New()
        m_mobile_slno = ""
        m_loc_name = ""
        m_box_no = ""
        m_model_code = ""
        m_repair_status_type = ""
    End Sub

    Public Property mobile_slno() As String
        Get
            Return m_mobile_slno
        End Get
        Set(ByVal Value As String)
            m_mobile_slno = Value
        End Set
    End Property
    Public Property loc_name() As String
        Get
            Return m_loc_name
        End Get
        Set(ByVal Value As String)
            m_loc_name = Value
        End Set
    End Property
    Public Property box_no() As String
        Get
            Return m_box_no
        End Get
        Set(ByVal Value As String)
            m_box_no = Value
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
    Public Property repair_status_type() As String
        Get
            Return m_repair_status_type
        End Get
        Set(ByVal Value As String)
            m_repair_status_type = Value
        End Set
    End Property

End Class
