using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using VelraBex.Services.Domain;
using Xunit;
using ZXing;
using ZXing.Common;

namespace VelraBex.Tests
{
    public class SmartSetupTests
    {
        public SmartSetupTests()
        {
            TestSetup.RegisterContainer();
        }

        [Fact]
        public void QrCodeImageIsDecoded()
        {
            var path = Path.Combine(TestSetup.TempFolder(), "qr.png");
            var writer = new BarcodeWriter { Format = BarcodeFormat.QR_CODE, Options = new EncodingOptions { Width = 240, Height = 240, Margin = 2 } };
            using (var image = writer.Write("P3U30 P3U30-5AAA1BBA 30.201 [3,7] [Main feeder]"))
            {
                image.Save(path, ImageFormat.Png);
            }

            var result = new SmartSetupService().DecodeQrCode(path);

            Assert.True(result.IsSmartSetupValid);
            Assert.Equal("P3U30", result.DeviceName);
            Assert.Equal("P3U30-5AAA1BBA", result.OrderCode);
            Assert.Equal(new[] { "3", "7" }, result.FunctionsIdArray);
            Assert.Equal("Main feeder", result.Title);
        }

        [Fact]
        public void ImageWithoutCodeIsAnInvalidCodeAndMissingFileAnInvalidFile()
        {
            var path = Path.Combine(TestSetup.TempFolder(), "blank.png");
            using (var image = new Bitmap(64, 64))
            {
                using (var graphics = Graphics.FromImage(image))
                {
                    graphics.Clear(Color.White);
                }

                image.Save(path, ImageFormat.Png);
            }

            var service = new SmartSetupService();
            var blank = service.DecodeQrCode(path);
            var missing = service.DecodeQrCode(path + ".none");

            Assert.False(blank.IsQRCodeValid);
            Assert.True(blank.IsFileValid);
            Assert.False(missing.IsFileValid);
        }
    }
}
