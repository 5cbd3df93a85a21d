Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    '''   The project's resources: the tray icon fu, read from My Project/Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ralnebex.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property fu() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("fu"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
