/*
 * Turns a device parameter into an image: either a JPEG sent as one hex string, or a
 * black-and-white bitmap packed as hex bytes with a run-length escape. The constructor picks the
 * mode from whether a JPEG parameter is given, decodes the current value and subscribes to
 * DeviceValue changes so each later value is decoded again. JPEG updates replace JpegImage and
 * raise JpegImageChanged; bitmap updates rewrite the pixels of the one Image in place. The pixel
 * buffer is never cleared, so pixels a new value does not reach keep their old state.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;

using VelraBex.Common;
using VelraBex.Common.Utils;
using VelraBex.Infrastructure.Enums;

namespace DataModel.G5
{
    public class Bitmap
    {
        int width;
        int height;
        Parameter bitmapDataParam;
        Parameter jpegDataParam;
        byte[] pixels;
        int stride;
        Int32Rect imageBounds;
        /// <summary>
        /// Joined, CRLF-free text of the last attempt; an identical new value is skipped even if
        /// that attempt failed.
        /// </summary>
        string lastRawData;
        byte[] jpegBytes;
        private static readonly string JpegStartString = "FFD8";
        private static readonly string JpegEndString = "FFD9";

        public Bitmap(int width, int height, Parameter bitmapDataParam, Parameter jpegDataParam)
        {
            this.width = width;
            this.height = height;
            this.bitmapDataParam = bitmapDataParam;
            this.jpegDataParam = jpegDataParam;
            
            if (this.jpegDataParam != null)
            {
                // Image stays null in this mode and bitmapDataParam is not read.
                UpdateJpegData();
                this.jpegDataParam.PropertyChanged += JpegDataParam_PropertyChanged;
            }
            else
            {
                pixels = new byte[width * height];

                PixelFormat pixelFormat = PixelFormats.Indexed8;
                // Indexed8 gives (8 + 7) / 8 = 1 byte per pixel, so stride equals width.
                int bpp = (pixelFormat.BitsPerPixel + 7) / 8;
                stride = bpp * width;

                imageBounds = new Int32Rect(0, 0, width, height);

                Image = new WriteableBitmap(width, height, 96, 96, pixelFormat, BitmapPalettes.BlackAndWhite);
                UpdatePixelData();
                bitmapDataParam.PropertyChanged += BitmapDataParam_PropertyChanged;
            }
        }

        public event EventHandler JpegImageChanged;

        public WriteableBitmap Image { get; set; }
        public BitmapImage JpegImage { get; set; }
        void JpegDataParam_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "DeviceValue")
                UpdateJpegData();
        }


        void BitmapDataParam_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "DeviceValue")
                UpdatePixelData();
        }

        void UpdateJpegData()
        {
            // Taken only when it starts and ends with the JPEG start and end markers; otherwise
            // the previous JpegImage stays.
            string data = jpegDataParam.GetDeviceValue(0);
            if (!string.IsNullOrEmpty(data) && data.StartsWith(JpegStartString) && data.EndsWith(JpegEndString))
            {
                jpegBytes = ConversionHelper.ConvertHexStringToByteArray(data);
                if (jpegBytes == null || jpegBytes.Length == 0)
                    return;

                using (var stream = new MemoryStream(jpegBytes))
                {
                    stream.Position = 0;
                    JpegImage = new BitmapImage();
                    JpegImage.BeginInit();
                    JpegImage.CreateOptions = BitmapCreateOptions.PreservePixelFormat;
                    JpegImage.CacheOption = BitmapCacheOption.OnLoad;
                    JpegImage.UriSource = null;  
                    JpegImage.StreamSource = stream;
                    JpegImage.EndInit();
                }
                // OnLoad has already decoded the stream during EndInit; freezing lets other
                // threads use the image.
                JpegImage.Freeze();
                JpegImageChanged?.Invoke(this, null);
            }
        }

        void UpdatePixelData()
        {
            string rawData = bitmapDataParam.GetDeviceValue(0);
            // Text with CRLF breaks counts as complete; otherwise all the parameter's elements are
            // joined in order.
            if (!rawData.Contains("\r\n"))
            {
                for (int i = 1; i < bitmapDataParam.Length; i++) {
                    rawData += bitmapDataParam.GetDeviceValue(i);
                }
            }
            rawData = rawData.Replace("\r\n", string.Empty);

            if (lastRawData == rawData)
                return;
            lastRawData = rawData;
            try
            {
                byte lastValue = 0;
                int repeatCount = 0;
                int rawLength = rawData.Length;
                int rawLengthIndex = 0;
                byte curValue = 0;
                int x = 0;
                int y = 0;
                // Must be non-empty and shorter than width * (height / 4) characters, e.g. 2048
                // for a 128x64 image; otherwise the buffer is written back unchanged.
                if (rawLength > 0 && rawLength < width * (height / 4))
                {
                    // y is the column and x the top row of the current 8-row band; the loop stops
                    // when that band's bottom row at column y leaves the buffer or fewer than two
                    // characters remain.
                    while (y + width * (x + 7) < pixels.Length && rawLength >= 2)
                    {
                        if (rawLengthIndex < rawData.Length && rawData[rawLengthIndex] == 'x')
                        {
                            // 'x' plus one hex digit repeats the previous byte that many more
                            // times: 'A' gives 10, '5' gives 5, anything above 'F', lowercase
                            // included, gives 0.
                            repeatCount = rawData[++rawLengthIndex];
                            rawLengthIndex++;
                            rawLength -= 2;
                            if (repeatCount > 'F') repeatCount = 0;
                            else if (repeatCount >= 'A') repeatCount -= 'A' - 10;
                            else repeatCount -= '0';
                        }
                        else if (byte.TryParse(rawData.Substring(rawLengthIndex, 2), NumberStyles.HexNumber, null, out curValue))
                        {
                            // Inverted so a set data bit becomes palette index 0; bit 0 goes to
                            // row x and bit 7 to row x + 7, both in column y.
                            curValue = (byte)~curValue;
                            pixels[y + width * (x + 0)] = (byte)((curValue & 0x01) >> 0);
                            pixels[y + width * (x + 1)] = (byte)((curValue & 0x02) >> 1);
                            pixels[y + width * (x + 2)] = (byte)((curValue & 0x04) >> 2);
                            pixels[y + width * (x + 3)] = (byte)((curValue & 0x08) >> 3);
                            pixels[y + width * (x + 4)] = (byte)((curValue & 0x10) >> 4);
                            pixels[y + width * (x + 5)] = (byte)((curValue & 0x20) >> 5);
                            pixels[y + width * (x + 6)] = (byte)((curValue & 0x40) >> 6);
                            pixels[y + width * (x + 7)] = (byte)((curValue & 0x80) >> 7);
                            y++;

                            lastValue = curValue;
                            rawLengthIndex += 2;
                            rawLength -= 2;
                        }
                        else
                            break;

                        // Only an escape makes the count positive; after a data byte it is zero or
                        // negative, so nothing repeats.
                        while (repeatCount-- > 0)
                        {
                            pixels[y + width * (x + 0)] = (byte)((lastValue & 0x01) >> 0);
                            pixels[y + width * (x + 1)] = (byte)((lastValue & 0x02) >> 1);
                            pixels[y + width * (x + 2)] = (byte)((lastValue & 0x04) >> 2);
                            pixels[y + width * (x + 3)] = (byte)((lastValue & 0x08) >> 3);
                            pixels[y + width * (x + 4)] = (byte)((lastValue & 0x10) >> 4);
                            pixels[y + width * (x + 5)] = (byte)((lastValue & 0x20) >> 5);
                            pixels[y + width * (x + 6)] = (byte)((lastValue & 0x40) >> 6);
                            pixels[y + width * (x + 7)] = (byte)((lastValue & 0x80) >> 7);
                            y++;
                        }
                        // After column 127 the next 8-row band starts, whatever width is.
                        if (y >= 128)
                        {
                            y = 0;
                            x += 8;
                        }
                    }
                }
                // Also reached when the guard rejects the text, showing the buffer as it stands.
                Image.WritePixels(imageBounds, pixels, stride, 0);
            }
            catch (Exception ex)
            {
                // Exceptions are logged, not rethrown; lastRawData is already set, so the same
                // value is not retried.
                EPLogger.Current.Error(LogPrefix.DataModel, $"{nameof(Bitmap)}.{nameof(UpdatePixelData)}  Display menu error", ex);
            }
        }
    }
}
