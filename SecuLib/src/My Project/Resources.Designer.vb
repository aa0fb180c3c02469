Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the project's resources (SecuLib.Resources).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>The ResourceManager of this module.</summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SecuLib.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>Image of the copy button.</summary>
        Friend ReadOnly Property CopyHS() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CopyHS"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>Image of the paste button.</summary>
        Friend ReadOnly Property PasteHS() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PasteHS"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
