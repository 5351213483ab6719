' Stand-in for the phone's Silverlight media types (System.Windows.Media): colours and brushes are
' kept as values; images are not decoded and nothing is drawn.
Imports System.IO

Namespace System.Windows.Media

    Public Structure Color
        Public A, R, G, B As Byte

        Public Shared Function FromArgb(a As Byte, r As Byte, g As Byte, b As Byte) As Color
            Return New Color With {.A = a, .R = r, .G = g, .B = b}
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", A, R, G, B)
        End Function
    End Structure

    Public NotInheritable Class Colors
        Public Shared ReadOnly Property Black As Color = Color.FromArgb(255, 0, 0, 0)
        Public Shared ReadOnly Property White As Color = Color.FromArgb(255, 255, 255, 255)
    End Class

    Public MustInherit Class Brush
    End Class

    Public Class SolidColorBrush
        Inherits Brush
        Public Sub New(color As Color)
            Me.Color = color
        End Sub
        Public Property Color As Color
    End Class

    Public Enum Stretch
        None
    End Enum

    Public MustInherit Class ImageSource
    End Class

    Public Class ImageBrush
        Inherits Brush
        Public Property Stretch As Stretch
        Public Property ImageSource As ImageSource
    End Class

End Namespace

Namespace System.Windows.Media.Imaging

    Public Class BitmapImage
        Inherits ImageSource
        ''' <summary>
        ''' The address is ignored and nothing is fetched or decoded, unlike Silverlight's
        ''' BitmapImage, which loads the image from it.
        ''' </summary>
        Public Sub New(uriSource As Uri)
        End Sub
    End Class

    ''' <summary>The renderer is not rebuilt: Render and Invalidate draw nothing.</summary>
    Public Class WriteableBitmap
        Inherits ImageSource
        Public Sub New(pixelWidth As Integer, pixelHeight As Integer)
        End Sub

        Public Sub Render(element As UIElement, transform As Object)
        End Sub

        Public Sub Invalidate()
        End Sub
    End Class

    Public Module Extensions
        ''' <summary>Writes a blank placeholder JPEG of the given size, through SkiaSharp.</summary>
        <Runtime.CompilerServices.Extension>
        Public Sub SaveJpeg(bitmap As WriteableBitmap, targetStream As Stream, targetWidth As Integer, targetHeight As Integer, orientation As Integer, quality As Integer)
            Using blank As New SkiaSharp.SKBitmap(targetWidth, targetHeight)
                blank.Erase(SkiaSharp.SKColors.White)
                blank.Encode(targetStream, SkiaSharp.SKEncodedImageFormat.Jpeg, quality)
            End Using
        End Sub
    End Module

End Namespace
