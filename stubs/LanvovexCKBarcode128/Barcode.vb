' Stand-in for the barcode library LanvovexCKBarcode128, not the real one. It keeps what the
' code sets and encodes, and GetImageData gives an image of the asked size with the data as its
' label; no bars are drawn.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace LanvovexCKBarcode128.BarcodeLib

    Public Enum TYPE
        UNSPECIFIED
        CODE128
    End Enum

    Public Enum AlignmentPositions
        CENTER
        LEFT
        RIGHT
    End Enum

    Public Enum LabelPositions
        TOPLEFT
        TOPCENTER
        TOPRIGHT
        BOTTOMLEFT
        BOTTOMCENTER
        BOTTOMRIGHT
    End Enum

    Public Enum SaveTypes
        JPG
        BMP
        PNG
        GIF
        TIFF
        UNSPECIFIED
    End Enum

    Public Class Barcode
        Public IncludeLabel As Boolean
        Public RotateFlipType As RotateFlipType
        Public Alignment As AlignmentPositions
        Public LabelPosition As LabelPositions
        ''' <summary>What Encode was last given.</summary>
        Public EncodedType As TYPE
        Public RawData As String
        Public Width As Integer
        Public Height As Integer

        Public Function Encode(ByVal pType As TYPE, ByVal pData As String, ByVal pWidth As Integer, ByVal pHeight As Integer) As Image
            EncodedType = pType
            RawData = pData
            Width = pWidth
            Height = pHeight
            Return Draw()
        End Function

        ''' <summary>The image of the last Encode in the format asked.</summary>
        Public Function GetImageData(ByVal pSaveType As SaveTypes) As Byte()
            Dim fmt As ImageFormat = ImageFormat.Jpeg
            Select Case pSaveType
                Case SaveTypes.BMP : fmt = ImageFormat.Bmp
                Case SaveTypes.PNG : fmt = ImageFormat.Png
                Case SaveTypes.GIF : fmt = ImageFormat.Gif
                Case SaveTypes.TIFF : fmt = ImageFormat.Tiff
            End Select
            Using img As Image = Draw(), ms As New MemoryStream
                img.Save(ms, fmt)
                Return ms.ToArray()
            End Using
        End Function

        Private Function Draw() As Image
            Dim bmp As New Bitmap(Math.Max(Width, 1), Math.Max(Height, 1))
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                If IncludeLabel AndAlso RawData <> "" Then
                    Using f As New Font(FontFamily.GenericMonospace, 8)
                        g.DrawString(RawData, f, Brushes.Black, 0, Math.Max(Height - 14, 0))
                    End Using
                End If
            End Using
            bmp.RotateFlip(RotateFlipType)
            Return bmp
        End Function
    End Class

End Namespace
