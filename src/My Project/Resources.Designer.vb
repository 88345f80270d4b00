Namespace My.Resources

    ''' <summary>
    ''' Gives the program's resources from My Project/Resources.resx by name.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' The built-in update image, Resources/SoldesLight16_Patch.sne.
        ''' </summary>
        Friend ReadOnly Property SoldesLight16_Patch() As Byte()
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("WindowsApplication1.Resources", GetType(Resources).Assembly)
                End If
                Return CType(resourceMan.GetObject("SoldesLight16_Patch"), Byte())
            End Get
        End Property
    End Module
End Namespace
