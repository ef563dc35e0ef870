' Holds one record of model, circuit reference, stock, repair module and service codes, each kept
' in a private field behind a read/write property with no checks, so any value, Nothing included,
' is stored as given.
Imports System
Public Class clsCctRef
    Private m_model_code As String = ""
    Private m_cct_ref As String = ""
    Private m_stk_code As String = ""
    Private m_repair_module As String = ""
    Private m_ser_code As String = ""
    Private m_ser_level As String = ""
    ''' <summary>
    ''' The only field without an initializer: cct_desc returns Nothing until it is set, while every
    ''' other property starts as an empty string.
    ''' </summary>
    Private m_cct_desc As String
    Private m_created_by As String = ""

    ''' <summary>
    ''' Getters return exactly what the setter last stored; nothing here trims, pads or validates
    ''' the codes.
    ''' </summary>
    Public Property created_by() As String
        Get
            Return m_created_by
        End Get
        Set(ByVal value As String)
            m_created_by = value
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
    Public Property cct_ref() As String
        Get
            Return m_cct_ref
        End Get
        Set(ByVal Value As String)
            m_cct_ref = Value
        End Set
    End Property
    Public Property stk_code() As String
        Get
            Return m_stk_code
        End Get
        Set(ByVal Value As String)
            m_stk_code = Value
        End Set
    End Property
    Public Property repair_module() As String
        Get
            Return m_repair_module
        End Get
        Set(ByVal Value As String)
            m_repair_module = Value
        End Set
    End Property
    Public Property ser_code() As String
        Get
            Return m_ser_code
        End Get
        Set(ByVal Value As String)
            m_ser_code = Value
        End Set
    End Property
    Public Property ser_level() As String
        Get
            Return m_ser_level
        End Get
        Set(ByVal Value As String)
            m_ser_level = Value
        End Set
    End Property
    Public Property cct_desc() As String
        Get
            Return m_cct_desc
        End Get
        Set(ByVal Value As String)
            m_cct_desc = Value
        End Set
    End Property
End Class
