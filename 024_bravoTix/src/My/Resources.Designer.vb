Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The project's resources: the help icon of the import form (a blank placeholder; the original image does not ship).</summary>
    Friend Module Resources
        Friend ReadOnly Property help() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(16, 16)
            End Get
        End Property
    End Module
End Namespace
