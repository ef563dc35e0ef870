''' <summary>
''' Holds a location code, a location name and a whole-number quantity.
''' </summary>
Public Class clsSerRepSparesInquiry

    Private s_loc_code As String
    Private s_loc_name As String
    Private s_qty As Integer

    Sub New()
        s_loc_code = ""
        s_loc_name = ""
        s_qty = 0
    End Sub
    Property loc_code() As String
        Get
            Return s_loc_code
        End Get
        Set(ByVal Value As String)
            s_loc_code = Value
        End Set
    End Property
    Property loc_name() As String
        Get
            Return s_loc_name
        End Get
        Set(ByVal Value As String)
            s_loc_name = Value
        End Set
    End Property
    ''' <summary>
    ''' This String property wraps an Integer field, so "5" is stored as 5, and text that is not a
    ''' number fails conversion when it is set.
    ''' </summary>
    Property qty() As String
        Get
            Return s_qty
        End Get
        Set(ByVal Value As String)
            s_qty = Value
        End Set
    End Property

End Class
