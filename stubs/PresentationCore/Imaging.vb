' Stand-in for WPF imaging (PresentationCore: System.Windows.Media.Imaging), which Mono does not have:
' a bitmap of 24-bit pixels, frames, and an encoder that writes a real BMP file.
Namespace System.Windows.Media
    Public Structure PixelFormat
        Public ReadOnly Property BitsPerPixel As Integer
        Friend Sub New(bits As Integer)
            BitsPerPixel = bits
        End Sub
    End Structure

    Public NotInheritable Class PixelFormats
        Public Shared ReadOnly Property Bgr24 As New PixelFormat(24)
    End Class
End Namespace

Namespace System.Windows.Media.Imaging
    Public Class BitmapPalette
    End Class

    Public Class BitmapSource
        Public ReadOnly Property PixelWidth As Integer
        Public ReadOnly Property PixelHeight As Integer
        Public ReadOnly Property DpiX As Double
        Public ReadOnly Property DpiY As Double
        Friend ReadOnly Pixels As Byte()
        Friend ReadOnly Stride As Integer
        Protected Sub New(width As Integer, height As Integer, dpiX As Double, dpiY As Double, pixels As Byte(), stride As Integer)
            PixelWidth = width : PixelHeight = height : Me.DpiX = dpiX : Me.DpiY = dpiY : Me.Pixels = pixels : Me.Stride = stride
        End Sub
        ''' <summary>Rows top to bottom, blue-green-red bytes; only Bgr24 is supported.</summary>
        Public Shared Function Create(pixelWidth As Integer, pixelHeight As Integer, dpiX As Double, dpiY As Double, format As PixelFormat, palette As BitmapPalette, pixels As Array, stride As Integer) As BitmapSource
            ' Stride and buffer length are not checked against width and height as WPF does, so a
            ' short buffer fails only when the encoder reads it.
            If format.BitsPerPixel <> 24 Then Throw New NotSupportedException("Only Bgr24 pixels are supported")
            ' Only a Byte() array is accepted; WPF also takes arrays of other element types, which
            ' throw InvalidCastException here.
            Return New BitmapSource(pixelWidth, pixelHeight, dpiX, dpiY, DirectCast(pixels, Byte()).Clone(), stride)
        End Function
    End Class

    Public Class BitmapFrame
        Inherits BitmapSource
        Private Sub New(source As BitmapSource)
            MyBase.New(source.PixelWidth, source.PixelHeight, source.DpiX, source.DpiY, source.Pixels, source.Stride)
        End Sub
        Public Shared Function Create(source As BitmapSource) As BitmapFrame
            Return New BitmapFrame(source)
        End Function
    End Class

    Public MustInherit Class BitmapEncoder
        Public ReadOnly Property Frames As New List(Of BitmapFrame)
        Public MustOverride Sub Save(stream As IO.Stream)
    End Class

    ''' <summary>Writes the first frame as an uncompressed 24-bit BMP.</summary>
    Public Class BmpBitmapEncoder
        Inherits BitmapEncoder
        Public Overrides Sub Save(stream As IO.Stream)
            Dim f = Frames(0)
            Dim rowSize = (f.PixelWidth * 3 + 3) And Not 3
            Dim imageSize = rowSize * f.PixelHeight
            Dim w As New IO.BinaryWriter(stream, Text.Encoding.ASCII, True)
            w.Write(CByte(AscW("B"c))) : w.Write(CByte(AscW("M"c)))
            w.Write(54 + imageSize) : w.Write(0) : w.Write(54)
            w.Write(40) : w.Write(f.PixelWidth) : w.Write(f.PixelHeight) : w.Write(CShort(1)) : w.Write(CShort(24))
            w.Write(0) : w.Write(imageSize)
            w.Write(CInt(f.DpiX / 0.0254)) : w.Write(CInt(f.DpiY / 0.0254)) : w.Write(0) : w.Write(0)
            Dim padding(rowSize - f.PixelWidth * 3 - 1) As Byte
            For row = f.PixelHeight - 1 To 0 Step -1
                w.Write(f.Pixels, row * f.Stride, f.PixelWidth * 3)
                w.Write(padding)
            Next
            w.Flush()
        End Sub
    End Class
End Namespace
