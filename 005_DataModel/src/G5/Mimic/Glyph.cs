using System;
using System.Windows;
using System.Windows.Media;
using VelraBex.Common;
using VelraBex.Infrastructure.Enums;

namespace DataModel.G5.Mimic
{
    /// <summary>
    /// Internal mimic font class. Represents one fixed size pixel image.
    /// </summary>
    public class Glyph
    {
        public const int DEFAULT_WIDTH = 6;
        public const int DEFAULT_HEIGHT = 8;

        public Glyph()
        {
            m_width = DEFAULT_WIDTH;
            m_height = DEFAULT_HEIGHT;
            m_image = new Color[DEFAULT_WIDTH,DEFAULT_HEIGHT];
        }

        /// <summary>
        /// Width and Height can be changed; the pixel array grows when they exceed its size, so
        /// in-range checks only pass for indices the array has.
        /// </summary>
        public int Width
        {
            get { return m_width; }
            set
            {
                if (value > m_image.GetLength(0))
                {
                    GrowImage(value, m_image.GetLength(1));
                }
                m_width = value;
            }
        }

        public int Height
        {
            get { return m_height; }
            set
            {
                if (value > m_image.GetLength(1))
                {
                    GrowImage(m_image.GetLength(0), value);
                }
                m_height = value;
            }
        }

        private void GrowImage(int width, int height)
        {
            var image = new Color[width, height];
            for (int x = 0; x < m_image.GetLength(0); x++)
            {
                for (int y = 0; y < m_image.GetLength(1); y++)
                {
                    image[x, y] = m_image[x, y];
                }
            }
            m_image = image;
        }

        public Color GetPixel(int x, int y)
        {
            // Reads outside the glyph throw, while SetPixel only logs and ignores the write.
            if (x < 0 || x >= m_width || y < 0 || y >= m_height)
            {
                throw new ArgumentOutOfRangeException();
            }
            return m_image[x, y];
        }

        public void SetPixel(int x, int y, Color color)
        {
            if (x < 0 || x >= m_width || y < 0 || y >= m_height)
            {
                EPLogger.Current.Warn(LogPrefix.P6, $"Glyph.SetPixel  Index out of bounds. Got ({x}, {y}), expexted between (0, 0) - ({m_width}, {m_height})", null, x, y, color);
                return;
            }
            m_image[x, y] = color;
        }

        /// <summary>
        /// Gets Rectangle describing visible outline of this glyph.
        /// Not always equal to the character outline rectangle!
        /// </summary>
        /// <returns></returns>
        public Rect GetVisibleOutline()
        {
            // Starting left and top at the size and right and bottom at zero lets any lit pixel
            // shrink or grow the bounds.
            var left = m_width;
            var top = m_height;
            var right = 0;
            var bottom = 0;

            for (int x =  0; x < m_width; x++)
            {
                for (int y = 0; y < m_height; y++)
                {
                    var pixel = m_image[x, y];
                    // Only a fully transparent pixel counts as empty; any nonzero alpha is
                    // visible.
                    if (pixel.A == 0) //no pixel here
                    {
                        continue;
                    }

                    if (x < left)
                    {
                        left = x;
                    }
                    if (y < top)
                    {
                        top = y;
                    }
                    if (x > right)
                    {
                        right = x;
                    }

                    if (y > bottom)
                    {
                        bottom = y;
                    }
                }
            }

            //special case: empty glyph
            if(left > right || top > bottom)
            {
                return new Rect(0, 0, 0, 0);
            }

            // The +1 turns inclusive pixel indices into a size; a single lit pixel at 2,3 gives
            // 2,3,1,1.
            var width = right - left + 1;
            var height = bottom - top + 1;
            return new Rect(left, top, width, height);
        }

        /// <summary>
        /// Gets Rectangle describing the full character cell,
        /// taking into account all of the glyph's pixels
        /// </summary>
        /// <returns></returns>
        public Rect GetCharacterOutline()
        {
            // Always the default 6x8 cell, regardless of Width, Height or content.
            return new Rect(0, 0, DEFAULT_WIDTH, DEFAULT_HEIGHT);
        }

        protected Color[,] m_image;
        protected int m_width;
        protected int m_height;
    }
}
