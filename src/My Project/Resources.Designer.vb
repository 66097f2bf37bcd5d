Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("NG_MScan.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AboutIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AboutIcon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CloseIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CloseIcon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NewDocument() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewDocument"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save16_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save16_16"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
