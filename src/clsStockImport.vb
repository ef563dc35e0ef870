Imports Microsoft.VisualBasic

''' <summary>
''' Holds one stock item row read during a stock import. Strings start empty and numbers start at
''' zero, so unset fields never read as Nothing. upd_dt stays Date.MinValue until set.
''' </summary>
Public Class clsStockImport
#Region "Member Variables"
    ''' <summary>
    ''' The setters store whatever they receive without trimming or checks, so assigning Nothing to
    ''' a string property replaces the empty-string default with Nothing.
    ''' </summary>
    Private m_stk_code As String = ""
    Private m_stk_desc As String = ""
    Private m_model_code As String = ""
    Private m_status_code As Integer = 0
    Private m_cat_code As String = ""
    ''' <summary>
    ''' Held as Double, a binary floating-point type, so a decimal price such as 0.1 is stored only
    ''' approximately and sums of many prices can drift in the last digits.
    ''' </summary>
    Private m_sel_price As Double = 0
    Private m_data_read As String = ""
    Private m_upd_dt As Date

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Each property is a plain pass-through: the getter returns its backing field and the setter
    ''' overwrites it, with no validation, conversion or change tracking.
    ''' </summary>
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
    Public Property model_code() As String
        Get
            Return m_model_code
        End Get
        Set(ByVal value As String)
            m_model_code = value
        End Set
    End Property
    Public Property status_code() As Integer
        Get
            Return m_status_code
        End Get
        Set(ByVal value As Integer)
            m_status_code = value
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
    Public Property sel_price() As Double
        Get
            Return m_sel_price
        End Get
        Set(ByVal value As Double)
            m_sel_price = value
        End Set
    End Property
    Public Property data_read() As String
        Get
            Return m_data_read
        End Get
        Set(ByVal value As String)
            m_data_read = value
        End Set
    End Property
    ''' <summary>
    ''' Date is a value type, so assigning Nothing here stores Date.MinValue, and a cleared date
    ''' cannot be told apart from one never set.
    ''' </summary>
    Public Property upd_dt() As Date
        Get
            Return m_upd_dt
        End Get
        Set(ByVal value As Date)
            m_upd_dt = value
        End Set
    End Property
   
#End Region

End Class
