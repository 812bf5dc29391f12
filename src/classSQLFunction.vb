''' <summary>
''' Pairs a name with SQL text. GetSQLLikeValue writes Value unquoted, and classSQLCollection wraps
''' a value in this class when it is added or set with IsFunction true.
''' </summary>
<DebuggerNonUserCode()> Public Class classSQLFunction
    Private c_Name As String
    Private c_Value As String
    Property Name() As String
        Get
            Return c_Name
        End Get
        Set(ByVal value As String)
            c_Name = value
        End Set
    End Property
    Property Value() As String
        Get
            Return c_Value
        End Get
        Set(ByVal value As String)
            c_Value = value
        End Set
    End Property
    Sub New(ByVal Name As String, ByVal Value As String)
        c_Name = Name
        c_Value = Value
    End Sub
End Class
