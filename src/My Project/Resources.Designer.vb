Namespace My.Resources

    ''' <summary>
    ''' The plug-in's images. The art of the error icon is not part of this repository: a blank
    ''' 16x16 image stands in for it.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property ProgressError() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(16, 16)
            End Get
        End Property
    End Module

End Namespace
