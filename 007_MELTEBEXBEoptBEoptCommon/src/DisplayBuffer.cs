/*
 * Keeps one shared off-screen bitmap and a Graphics that draws into it; callers paint through
 * BufferGraphics, then Render copies the bitmap onto a target in one step. CreateGraphics must run
 * first, because every other member uses the fields it sets.
 */
using System.Drawing;

namespace MELTEBEX.BEopt.BEoptCommon
{
    static class DisplayBuffer
    {
        #region Private fields
        static Bitmap m_displayBuffer;
        static Graphics m_graphics;
        static Rectangle m_clientRect;
        #endregion
        #region Methods
        static public void CreateGraphics(Rectangle clientRectangle)
        {
            m_clientRect = clientRectangle;
            m_displayBuffer = new Bitmap(m_clientRect.Width,
                m_clientRect.Height);
            m_graphics = Graphics.FromImage(m_displayBuffer);
        }

        static public void Render(Graphics drawingGraphics)
        {
            drawingGraphics.DrawImage(m_displayBuffer, m_clientRect);
            // Render disposes the Graphics it is given, so the caller must not use it afterwards.
            drawingGraphics.Dispose();
        }

        static public Graphics BufferGraphics
        {
            get { return m_graphics; }
        }

        public static void Dispose()
        {
            m_displayBuffer.Dispose();
            m_graphics.Dispose();
        }

        #endregion
    }
}
