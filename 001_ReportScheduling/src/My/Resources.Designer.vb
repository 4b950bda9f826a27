Namespace My.Resources
    ''' <summary>
    ''' The program's own resources (My.Resources): abtlogo, the product logo that the About and
    ''' splash windows show, kept in My/Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property abtlogo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("abtlogo"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
