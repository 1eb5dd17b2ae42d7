/*
 * Carries the outcome of one scan across an application-domain boundary: the image bytes, a
 * numeric result code, a message and a validity flag. A result is valid only when it is built from
 * a non-empty image with exit code 0. The error-code and exception constructors chain to an empty
 * image, so they are never valid.
 */
using System;

namespace VelraBex.Common.DataTypes
{
    [Serializable]
    public class ScanResult : MarshalByRefObject
    {
        

        /// <summary>
        /// Returns a new instance on each access, with code 9 and no message.
        /// </summary>
        public static ScanResult DeviceNotFound => new ScanResult
        {
            ResultCode = 9,
            IsValid = false
        };
        public bool IsValid { get; private set; }
        public int ResultCode { get; private set; }

        public string Message { get; private set; }

        public byte[] ScannedImage { get; }

        public ScanResult(int errorCodeEx) : this(new byte[0])
        {
            // COM error codes arrive as negative ints, and the unsigned view lets them match the
            // hexadecimal cases below, e.g. 0x80210006 gives code 10.
            uint errorCode = (uint)errorCodeEx;

            // An unlisted error code leaves ResultCode at 0 and Message null, yet the result is
            // still invalid.
            switch (errorCode)
            {
                case 0x80210006:
                    ResultCode = 10;
                    Message = "The scanner is busy or isn't ready";
                    break;
                case 0x80210064:
                    ResultCode = 11;
                    Message = "The scanning process has been cancelled.";
                    break;
                case 0x8021000C:
                    ResultCode = 12;
                    Message = "There is an incorrect setting on the WIA device.";
                    break;
                case 0x80210005:
                    ResultCode = 13;
                    Message = "The device is offline. Make sure the device is powered on and connected to the PC.";
                    break;
                case 0x80210001:
                    ResultCode = 14;
                    Message = "An unknown error has occurred with the WIA device.";
                    break;
            }

            IsValid = false;
        }
        public ScanResult(byte[] scannedImage) : this(scannedImage, 0)
        {
        }

        public ScanResult(Exception exception) : this(new byte[0], 14)
        {
            Message = exception.Message;
            IsValid = false;
        }

        public ScanResult(byte[] scannedImage, int exitCode)
        {
            ScannedImage = scannedImage;
            ResultCode = exitCode;
            IsValid = exitCode == 0 && scannedImage != null && scannedImage.Length > 0;
        }
        
        private ScanResult()
        {
        }
    }
}
