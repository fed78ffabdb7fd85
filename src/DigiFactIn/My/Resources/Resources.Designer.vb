Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly-typed access to the resources of Resources.resx.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("DigiFactIn.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property C_APPLICATION_NAME() As String
            Get
                Return ResourceManager.GetString("C_APPLICATION_NAME", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property C_APPLICATION_NAME_CONFIG() As String
            Get
                Return ResourceManager.GetString("C_APPLICATION_NAME_CONFIG", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property digifactin1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("digifactin1", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gifCargando() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("gifCargando", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
