Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the images in Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ADTidy.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property calendar_close_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("calendar_close_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property close_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("close_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property close_161() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("close_161"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property diskette_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("diskette_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property document_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("document_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property document_next_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("document_next_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property files_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("files_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gear_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("gear_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property group_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("group_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property help_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("help_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property info_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("info_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property list_next_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("list_next_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property lock_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("lock_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mail_next_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mail_next_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property monitor_write_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("monitor_write_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property monitor_zoom_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("monitor_zoom_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property next_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("next_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property next_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("next_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ok_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ok_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property preview_write_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("preview_write_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sign_dollar_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("sign_dollar_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property text_bubble_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("text_bubble_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property user_write_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("user_write_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property user_zoom_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("user_zoom_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property window_config_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("window_config_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property window_info_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("window_info_48"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property world_next_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("world_next_16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zoom_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("zoom_16"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
