/*
 * Parses scanned QR text into a device name, order code, firmware version, a bracketed function
 * list and a bracketed title, and sets flags for whether text was present and whether it matched
 * the expected layout. The constructor stores the raw text first. Blank text is then marked as an
 * invalid code and nothing more happens. Other text is marked as a valid code and passed to the
 * regex parse, which sets the smart-setup flag only when the pattern matches.
 */
using System;
using System.Text.RegularExpressions;
using VelraBex.Common.Utils;

namespace DataModel.SmartSetup.QRCode
{
    public class QRCodeReadResult
    {
        #region Fields

        private bool isSmartSetupValid;

        #endregion

        #region Properties

        /// <summary>
        /// These properties are expression-bodied, so each read builds a fresh instance from empty
        /// text. InvalidFile also clears IsFileValid.
        /// </summary>
        public static QRCodeReadResult InvalidCode => new QRCodeReadResult(string.Empty);
        public static QRCodeReadResult InvalidFile => new QRCodeReadResult(string.Empty) { IsFileValid = false };

        public bool IsFileValid { get; private set; } = true;
        public bool IsQRCodeValid { get; set; }
        public string DeviceFamilyType => DeviceModelHelper.RecognizeDeviceFamilyType(DeviceName).ToString();
        public string DeviceName { get; set; }
        public string OrderCode { get; set; }
        public string Version { get; set; }
        public string Functions { get; set; }
        public string[] FunctionsIdArray { get; set; }
        public string Title { get; set; }
        public string DeviceFullName => DeviceName + " " + OrderCode + " " + Version;

        public string ScannedText { get; private set; }

        public bool IsSmartSetupValid
        {
            // Both flags must hold, so setting this to true has no visible effect while
            // IsQRCodeValid is false.
            get => IsQRCodeValid && isSmartSetupValid;
            set => isSmartSetupValid = value;
        }

        #endregion

        #region Constructors

        public QRCodeReadResult(string qrCodeText)
        {
            ScannedText = qrCodeText;
            if (string.IsNullOrWhiteSpace(qrCodeText))
            {
                IsQRCodeValid = false;
                return;
            }

            IsQRCodeValid = true;
            ParseCode(qrCodeText);
        }
        #endregion

        #region Methods

        private void ParseCode(string qrCodeText)
        {
            // Example: "ABC 12-34-56 V1.0 [1,2] [Name]" gives device "ABC", order code "12-34-56",
            // version "V1.0", functions "[1,2]", IDs "1" and "2", and title "Name". The match is
            // not anchored, and the greedy firmware group backs off to leave room for the two
            // bracketed groups.
            const string pattern = @"(?'device'\w+)\s(?'ordercode'[0-9a-zA-Z\*]+-*[0-9a-zA-Z\*]+-*[0-9a-zA-Z\*]+)\s(?'firmware'.+)\s(?'functions'\[.+\])\s(?'title'\[.+\])";
            Match match = Regex.Match(qrCodeText, pattern, RegexOptions.Compiled);
            if (!match.Success)
            {
                // Text that doesn't match keeps IsQRCodeValid true but leaves every parsed
                // property null and IsSmartSetupValid false.
                return;
            }

            DeviceName = match.Groups["device"].Value;
            OrderCode = match.Groups["ordercode"].Value;
            Version = match.Groups["firmware"].Value;
            Functions = match.Groups["functions"].Value;
            Title = RemoveParentheses(match.Groups["title"].Value);
            FunctionsIdArray = RemoveParentheses(Functions).Split(new[] { "," }, StringSplitOptions.RemoveEmptyEntries);

            IsSmartSetupValid = true;
        }

        private string RemoveParentheses(string value)
        {
            return value.Replace("[", string.Empty).Replace("]", string.Empty);
        }

        #endregion
    }
}
