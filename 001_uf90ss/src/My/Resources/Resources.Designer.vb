Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("uf90ss.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property msgs_eng() As String
            Get
                Return ResourceManager.GetString("msgs_eng", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property unform() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("unform", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Play_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Play_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Stop_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Stop_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Service_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Service_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Delete_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Delete_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Help_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Help_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
