' Stand-in for the cash-desk host's service contracts, host part: its pictures, texts, colours and
' splash window, and the card answer of the access-control services.
Imports System.Drawing
Imports System.IO

Namespace Skidata.Resources

    ''' <summary>The size, in pixels, at which an icon is drawn.</summary>
    Public Enum StartSize
        ThirtyTwo = 32
        Size32x32 = 32
        FortyEight = 48
        Size48x48 = 48
    End Enum

    ''' <summary>
    ''' Hands out the host's pictures by name. The stand-in has no picture files: every name gives a
    ''' blank (transparent) picture, made in code, of the size asked (48x48 by default).
    ''' </summary>
    Public Class ResourceAccessorNew
        Protected Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New ResourceAccessorNew

        Public Function GetBitmap(name As String) As Bitmap
            Return GetBitmap(name, 48, 48)
        End Function

        Public Function GetBitmap(name As String, size As Size) As Bitmap
            Return GetBitmap(name, size.Width, size.Height)
        End Function

        Public Function GetBitmap(name As String, width As Integer, height As Integer) As Bitmap
            If String.IsNullOrEmpty(name) Then Return Nothing
            Return New Bitmap(width, height)
        End Function

        ''' <summary>The picture as an icon file (.ico).</summary>
        Public Function GetResourceStream(name As String) As Stream
            If String.IsNullOrEmpty(name) Then Return Nothing
            Using picture = GetBitmap(name)
                Return IconGenerator.ToIconStream(picture)
            End Using
        End Function
    End Class

    Public NotInheritable Class IconGenerator
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Draws the second icon over the first, each at its size and placed by its alignment in a
        ''' square of the first one's size; the result is an icon file (.ico).
        ''' </summary>
        Public Shared Function CombineIcons(first As Stream, firstSize As StartSize, firstAlignment As ContentAlignment, second As Stream, secondSize As StartSize, secondAlignment As ContentAlignment) As Stream
            Using canvas As New Bitmap(firstSize, firstSize)
                Using g = Graphics.FromImage(canvas)
                    Draw(g, firstSize, first, firstSize, firstAlignment)
                    Draw(g, firstSize, second, secondSize, secondAlignment)
                End Using
                Return ToIconStream(canvas)
            End Using
        End Function

        Private Shared Sub Draw(g As Graphics, canvasSize As Integer, icon As Stream, size As Integer, alignment As ContentAlignment)
            If icon Is Nothing Then Return
            icon.Position = 0
            Dim free = canvasSize - size
            Dim x = If((alignment And (ContentAlignment.TopLeft Or ContentAlignment.MiddleLeft Or ContentAlignment.BottomLeft)) <> 0, 0,
                    If((alignment And (ContentAlignment.TopCenter Or ContentAlignment.MiddleCenter Or ContentAlignment.BottomCenter)) <> 0, free \ 2, free))
            Dim y = If(alignment < ContentAlignment.MiddleLeft, 0, If(alignment < ContentAlignment.BottomLeft, free \ 2, free))
            Using read As New Icon(icon, size, size), picture = read.ToBitmap()
                g.DrawImage(picture, x, y, size, size)
            End Using
        End Sub

        ''' <summary>An icon file holding the picture at 16, 24, 32 and 48 pixels, as 32-bit images.</summary>
        Friend Shared Function ToIconStream(picture As Bitmap) As Stream
            Dim sizes = {16, 24, 32, 48}
            Dim result As New MemoryStream()
            Dim writer As New BinaryWriter(result)
            ' file header and directory: size, no palette, 1 plane, 32 bits, length and offset
            writer.Write(0S) : writer.Write(1S) : writer.Write(CShort(sizes.Length))
            Dim offset = 6 + 16 * sizes.Length
            For Each size In sizes
                writer.Write(CByte(size)) : writer.Write(CByte(size)) : writer.Write(0S) : writer.Write(1S) : writer.Write(32S)
                writer.Write(ImageLength(size)) : writer.Write(offset)
                offset += ImageLength(size)
            Next
            ' each image: bitmap header, pixels bottom-up (BGRA), an empty mask (the alpha decides)
            For Each size In sizes
                Using scaled As New Bitmap(picture, size, size)
                    writer.Write(40) : writer.Write(size) : writer.Write(size * 2) : writer.Write(1S) : writer.Write(32S)
                    writer.Write(0) : writer.Write(ImageLength(size) - 40) : writer.Write(0) : writer.Write(0) : writer.Write(0) : writer.Write(0)
                    For y = size - 1 To 0 Step -1
                        For x = 0 To size - 1
                            writer.Write(scaled.GetPixel(x, y).ToArgb())
                        Next
                    Next
                    writer.Write(New Byte(MaskLength(size) - 1) {})
                End Using
            Next
            writer.Flush()
            result.Position = 0
            Return result
        End Function

        Private Shared Function MaskLength(size As Integer) As Integer
            Return ((size + 31) \ 32) * 4 * size
        End Function

        Private Shared Function ImageLength(size As Integer) As Integer
            Return 40 + size * size * 4 + MaskLength(size)
        End Function
    End Class

End Namespace

Namespace Skidata.Resources.CashDeskServices

    ''' <summary>Hands out the pictures of the cash-desk services (see ResourceAccessorNew).</summary>
    Public Class ResourceAccessor
        Inherits ResourceAccessorNew

        Private Sub New()
        End Sub

        Public Shared Shadows ReadOnly Property MyInstance As New ResourceAccessor
    End Class

End Namespace

Namespace Skidata.Drawing

    Public NotInheritable Class Colors
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property SilverGrey As Color = Color.FromArgb(192, 192, 192)
    End Class

End Namespace

Namespace Skidata.Internationalization

    Public NotInheritable Class LocalizedText
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Colon As String = ":"
        Public Shared ReadOnly Property NotYetImplemented As String = "Not yet implemented."
    End Class

End Namespace

Namespace Skidata.Windows.Forms

    ''' <summary>
    ''' The host's splash window. The stand-in opens no window; it keeps the progress last reported.
    ''' </summary>
    Public Class Splasher
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New Splasher

        ''' <summary>Percent done.</summary>
        Public ReadOnly Property Progress As Integer
        Public ReadOnly Property Text As String

        Public Sub ReportProgress(progress As Integer, text As String)
            _Progress = progress
            _Text = text
        End Sub
    End Class

End Namespace

Namespace Skidata.Client1Card

    ''' <summary>The permissions a card answer carries.</summary>
    Public Class PermissionResponseView
        ''' <summary>The permissions: a collection of the access-control library's permissions.</summary>
        Public Property Permissions As Object

        ''' <summary>The permissions as text, one line a permission.</summary>
        Public Function Serialize() As String
            Dim items = TryCast(Permissions, IEnumerable)
            If items Is Nothing Then Return If(Permissions?.ToString(), String.Empty)
            Return String.Join(vbCrLf, items.Cast(Of Object)())
        End Function
    End Class

End Namespace
