Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The project's resources (My/Resources.resx): the state button's two images.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("RefEditControl.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>Image of the state button while the dialog is full size (collapse).</summary>
        Friend ReadOnly Property RefEdit0() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RefEdit0"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>Image of the state button in the short form (expand).</summary>
        Friend ReadOnly Property RefEdit1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RefEdit1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
