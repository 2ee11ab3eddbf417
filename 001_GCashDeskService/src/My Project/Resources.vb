Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The project's resources. The pictures are not shipped, so each one is a blank placeholder.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        ''' <summary>
        ''' The owner picture shown when a data carrier's owner has none: a new white bitmap on each
        ''' call, since the callers dispose it.
        ''' </summary>
        Friend ReadOnly Property NoOwnerPicture() As Global.System.Drawing.Bitmap
            Get
                Dim picture As New Global.System.Drawing.Bitmap(120, 160)
                Using g As Global.System.Drawing.Graphics = Global.System.Drawing.Graphics.FromImage(picture)
                    g.Clear(Global.System.Drawing.Color.White)
                End Using
                Return picture
            End Get
        End Property
    End Module
End Namespace
