Namespace My.Resources
    ''' <summary>
    ''' The plot toolbar's button images. The original images are not part of the project: each is a
    ''' blank 32-pixel placeholder.
    ''' </summary>
    Friend Module Resources
        ''' <summary>
        ''' Each call builds a separate bitmap, so no two toolbar images share one object, and
        ''' disposing one button's image leaves the others usable.
        ''' </summary>
        Private Function placeholder() As System.Drawing.Bitmap
            Return New System.Drawing.Bitmap(32, 32)
        End Function

        ''' <summary>
        ''' Each of these read-only properties is set once, when the module is first used, so every
        ''' read returns that same bitmap instance; a caller that disposes it leaves the property
        ''' holding a disposed image for later readers.
        ''' </summary>
        Friend ReadOnly Property ZoomIn As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property ZoomOut As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property Arrow2Right As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property Arrow2Left As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property Arrow2Down As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property Arrow2Up As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property ArrowCW As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property ArrowCCW As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property FullScreen As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property FitHorizontal As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property FitVertical As System.Drawing.Bitmap = placeholder()
        Friend ReadOnly Property Refresh As System.Drawing.Bitmap = placeholder()
    End Module
End Namespace
