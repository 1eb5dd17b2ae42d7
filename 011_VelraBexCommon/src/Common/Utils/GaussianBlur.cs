using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace VelraBex.Common.Common.Utils
{
    /// <summary>
    /// Blurs an image with a Gaussian kernel (two passes, horizontal then vertical), to smooth
    /// scan noise before a code is read again.
    /// </summary>
    public class GaussianBlur
    {
        private readonly int width;
        private readonly int height;
        private readonly byte[] pixels;

        public GaussianBlur(Bitmap image)
        {
            width = image.Width;
            height = image.Height;
            using (var copy = new Bitmap(image.Width, image.Height, PixelFormat.Format32bppArgb))
            {
                using (var graphics = Graphics.FromImage(copy))
                {
                    graphics.DrawImage(image, 0, 0, image.Width, image.Height);
                }

                pixels = ReadPixels(copy);
            }
        }

        /// <summary>
        /// A new image blurred with the given radius (in pixels).
        /// </summary>
        public Bitmap Process(int radius)
        {
            var kernel = CreateKernel(Math.Max(radius, 1));
            var horizontal = Convolve(pixels, kernel, 1, 0);
            var result = Convolve(horizontal, kernel, 0, 1);
            var bitmap = new Bitmap(width, height, PixelFormat.Format32bppArgb);
            var data = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
            Marshal.Copy(result, 0, data.Scan0, result.Length);
            bitmap.UnlockBits(data);
            return bitmap;
        }

        private static byte[] ReadPixels(Bitmap bitmap)
        {
            var data = bitmap.LockBits(new Rectangle(0, 0, bitmap.Width, bitmap.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
            var bytes = new byte[bitmap.Width * bitmap.Height * 4];
            for (int y = 0; y < bitmap.Height; y++)
            {
                Marshal.Copy(data.Scan0 + y * data.Stride, bytes, y * bitmap.Width * 4, bitmap.Width * 4);
            }

            bitmap.UnlockBits(data);
            return bytes;
        }

        private static double[] CreateKernel(int radius)
        {
            double sigma = radius / 2.0;
            var kernel = new double[2 * radius + 1];
            double sum = 0;
            for (int i = -radius; i <= radius; i++)
            {
                kernel[i + radius] = Math.Exp(-(i * i) / (2 * sigma * sigma));
                sum += kernel[i + radius];
            }

            for (int i = 0; i < kernel.Length; i++)
            {
                kernel[i] /= sum;
            }

            return kernel;
        }

        private byte[] Convolve(byte[] source, double[] kernel, int dx, int dy)
        {
            int radius = kernel.Length / 2;
            var target = new byte[source.Length];
            for (int y = 0; y < height; y++)
            {
                for (int x = 0; x < width; x++)
                {
                    for (int channel = 0; channel < 4; channel++)
                    {
                        double value = 0;
                        for (int k = -radius; k <= radius; k++)
                        {
                            int sx = Math.Min(Math.Max(x + k * dx, 0), width - 1);
                            int sy = Math.Min(Math.Max(y + k * dy, 0), height - 1);
                            value += kernel[k + radius] * source[(sy * width + sx) * 4 + channel];
                        }

                        target[(y * width + x) * 4 + channel] = (byte)Math.Round(value);
                    }
                }
            }

            return target;
        }
    }
}
