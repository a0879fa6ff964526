' The strongly typed access to My Project\Resources.resx (My.Resources), written as the resource
' designer writes it.
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("GarlaRen.Resources", GetType(Resources).Assembly)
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

        Private Function Image(ByVal name As String) As Global.System.Drawing.Bitmap
            Return CType(ResourceManager.GetObject(name, resourceCulture), Global.System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property CloudUser() As Global.System.Drawing.Bitmap
            Get
                Return Image("CloudUser")
            End Get
        End Property
        Friend ReadOnly Property Report() As Global.System.Drawing.Bitmap
            Get
                Return Image("Report")
            End Get
        End Property
        Friend ReadOnly Property PlugInIcon() As Global.System.Drawing.Bitmap
            Get
                Return Image("PlugInIcon")
            End Get
        End Property
        Friend ReadOnly Property PropertyStateColor() As Global.System.Drawing.Bitmap
            Get
                Return Image("PropertyStateColor")
            End Get
        End Property
        Friend ReadOnly Property i_del() As Global.System.Drawing.Bitmap
            Get
                Return Image("i_del")
            End Get
        End Property
        Friend ReadOnly Property FolderOpen() As Global.System.Drawing.Bitmap
            Get
                Return Image("FolderOpen")
            End Get
        End Property
        Friend ReadOnly Property add() As Global.System.Drawing.Bitmap
            Get
                Return Image("add")
            End Get
        End Property
        Friend ReadOnly Property copy() As Global.System.Drawing.Bitmap
            Get
                Return Image("copy")
            End Get
        End Property
        Friend ReadOnly Property strCurrentPlan() As String
            Get
                Return ResourceManager.GetString("strCurrentPlan", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property strAllElements() As String
            Get
                Return ResourceManager.GetString("strAllElements", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
