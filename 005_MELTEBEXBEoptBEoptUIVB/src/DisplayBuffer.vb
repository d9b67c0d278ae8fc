''' <summary>
''' Keeps a single shared off-screen 32-bit premultiplied-ARGB bitmap, sized to a client rectangle,
''' with a Graphics object tuned for speed: low interpolation, no smoothing and high-speed
''' compositing. CreateGraphics must run first. Callers then draw into BufferGraphics, and Render
''' copies the finished bitmap onto a target Graphics in one call and disposes that target, so the
''' target cannot be reused afterwards. HasBeenCreated compares a rectangle to the stored one field
''' by field, and Dispose zeroes that rectangle, releases the bitmap and Graphics, and forces a
''' collection.
''' </summary>
Public Class DisplayBuffer
#Region "Class Level Variable Declarations"
    Private Shared m_displayBuffer As Bitmap
    Private Shared m_graphics As Graphics
    Private Shared m_clientRect As Rectangle
#End Region
    Public Shared Sub CreateGraphics(ByVal clientRectange As Rectangle)
        m_clientRect = clientRectange
        m_displayBuffer = New Bitmap(m_clientRect.Width, m_clientRect.Height, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
        m_graphics = Graphics.FromImage(m_displayBuffer)
        'All good, so let's give it the attributes
        m_graphics.InterpolationMode = Drawing2D.InterpolationMode.Low
        m_graphics.SmoothingMode = Drawing2D.SmoothingMode.None
        m_graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.None
        m_graphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
    End Sub
    Public Shared Sub Render(ByRef drawingGraphics As Graphics)
        drawingGraphics.DrawImage(m_displayBuffer, m_clientRect)
        drawingGraphics.Dispose()
    End Sub
    Public Shared Function BufferGraphics() As Graphics
        Return m_graphics
    End Function
    Public Shared Function HasBeenCreated(ByVal clientRectangle As Rectangle) As Boolean
        If clientRectangle.X = m_clientRect.X AndAlso clientRectangle.Y = m_clientRect.Y AndAlso clientRectangle.Width = m_clientRect.Width AndAlso clientRectangle.Height = m_clientRect.Height Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Sub Dispose()
        If Not m_clientRect.IsEmpty Then
            m_clientRect.X = 0
            m_clientRect.Y = 0
            m_clientRect.Width = 0
            m_clientRect.Height = 0
        End If
        If Not IsNothing(m_displayBuffer) Then m_displayBuffer.Dispose()
        If Not IsNothing(m_graphics) Then m_graphics.Dispose()
        GC.Collect()
    End Sub
End Class
