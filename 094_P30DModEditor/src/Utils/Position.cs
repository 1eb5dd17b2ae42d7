using System.Drawing;

namespace P30DModEditor.Utils
{
    /// <summary>
    /// position and size of a parent form, to place a dialog in its middle
    /// </summary>
    public class Position
    {
        private readonly int m_iX;
        private readonly int m_iY;
        private readonly int m_iWidth;
        private readonly int m_iHeight;

        public Position(int _x, int _y, int _width, int _height)
        {
            m_iX = _x;
            m_iY = _y;
            m_iWidth = _width;
            m_iHeight = _height;
        }

        public Point GetMiddelOfParent(int _width, int _height)
        {
            return new Point(m_iX + (m_iWidth - _width) / 2, m_iY + (m_iHeight - _height) / 2);
        }
    }
}
