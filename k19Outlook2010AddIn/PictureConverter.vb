Imports System.Drawing

''' <summary>
''' Gives Office the add-in's images (My.Resources) as pictures. The picture object is a managed one,
''' since AxHost.GetIPictureDispFromPicture is not available everywhere the add-in runs.
''' </summary>
Public Class PictureConverter

    Public Shared Function ResourcePictureDisp(ByVal name As String) As stdole.IPictureDisp
        Dim image As Image = CType(My.Resources.ResourceManager.GetObject(name, My.Resources.Culture), Image)
        If image Is Nothing Then Return Nothing
        Return New PictureDisp(image)
    End Function

    ''' <summary>
    ''' A bitmap picture; sizes in HIMETRIC (0.01 mm) as OLE pictures give them.
    ''' </summary>
    Public Class PictureDisp
        Implements stdole.IPictureDisp

        Private Const PICTYPE_BITMAP As Short = 1

        Public ReadOnly Image As Image

        Public Sub New(ByVal image As Image)
            Me.Image = image
        End Sub

        Private fHandle As IntPtr = IntPtr.Zero
        Private fPalette As Integer = 0

        ' A GDI bitmap of the image, made on first use (OLE handles are 32-bit values).
        Public ReadOnly Property Handle() As Integer Implements stdole.IPictureDisp.Handle
            Get
                If fHandle = IntPtr.Zero Then fHandle = CType(Image, Bitmap).GetHbitmap()
                Return BitConverter.ToInt32(BitConverter.GetBytes(fHandle.ToInt64()), 0)
            End Get
        End Property

        Public Property hPal() As Integer Implements stdole.IPictureDisp.hPal
            Get
                Return fPalette
            End Get
            Set(ByVal value As Integer)
                fPalette = value
            End Set
        End Property

        Public ReadOnly Property Type() As Short Implements stdole.IPictureDisp.Type
            Get
                Return PICTYPE_BITMAP
            End Get
        End Property

        Public ReadOnly Property Width() As Integer Implements stdole.IPictureDisp.Width
            Get
                Return ToHimetric(Image.Width, Image.HorizontalResolution)
            End Get
        End Property

        Public ReadOnly Property Height() As Integer Implements stdole.IPictureDisp.Height
            Get
                Return ToHimetric(Image.Height, Image.VerticalResolution)
            End Get
        End Property

        ' Draws the image into the rectangle (x, y, cx, cy) of the device context.
        Public Sub Render(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal cxSrc As Integer, ByVal cySrc As Integer, ByVal prcWBounds As IntPtr) Implements stdole.IPictureDisp.Render
            Using g As Graphics = Graphics.FromHdc(New IntPtr(hdc))
                g.DrawImage(Image, x, y, cx, cy)
            End Using
        End Sub

        Private Shared Function ToHimetric(ByVal pixels As Integer, ByVal dpi As Single) As Integer
            Return CInt(Math.Round(pixels * 2540.0 / dpi))
        End Function

    End Class

End Class
