''' <summary>
''' Holds one stock-on-hand record: location code, stock code, mobile type, quantity and update
''' date, each as a property over a private field. The constructor sets the three strings to empty
''' and qty to zero, and upd_dt keeps Date's default. qty is exposed as Integer over a Long field,
''' and its only writer takes an Integer, so the stored value always stays within Integer range.
''' </summary>
Public Class clsStockOnHandMaster


    Private m_loc_code As String
    Private m_stk_code As String
    Private m_mobile_type As String
    Private m_qty As Long
    Private m_upd_dt As Date

    Public Property loc_code() As String
        Get
            Return m_loc_code
        End Get
        Set(ByVal value As String)
            m_loc_code = value
        End Set
    End Property

    Public Property stk_code() As String
        Get
            Return m_stk_code
        End Get
        Set(ByVal value As String)
            m_stk_code = value
        End Set
    End Property

    Public Property mobile_type() As String
        Get
            Return m_mobile_type
        End Get
        Set(ByVal value As String)
            m_mobile_type = value
        End Set
    End Property

    Public Property qty() As Integer
        Get
            Return m_qty
        End Get
        Set(ByVal value As Integer)
            m_qty = value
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

    Public Sub New()
        Me.loc_code = ""
        Me.stk_code = ""
        Me.mobile_type = ""
        Me.qty = 0
    End Sub

End Class
