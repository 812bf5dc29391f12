'------------------------------------------------------------------------------
' Strongly typed access to My Project\Resources.resx.
'------------------------------------------------------------------------------
Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("soldaro.services.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property arrow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property expand_up() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("expand_up", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property expand_down() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("expand_down", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' The HTML of a mail: %body% is the message, %sign% the sender's signature.
        ''' </summary>
        Friend ReadOnly Property email_template() As String
            Get
                Return ResourceManager.GetString("email_template", Culture)
            End Get
        End Property
    End Module
End Namespace
