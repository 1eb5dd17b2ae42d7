using VelraBex.Common.Common.Utils;
using System.Text.RegularExpressions;

namespace VelraBex.Common.DataTypes
{
    /// <summary>
    /// Typ reprezentujúci verziu zariadenia
    /// 
    /// Konštruktory:
    ///     Z integeru
    ///     Z reťazcu verzie (POZOR, je tam rozpoznávací modul s regexom pre výber kladného celého čísla zo zadanej hodnoty, teda podpora písmen a desatin. čísel)
    ///     Priláde reťazca čísel
    ///     
    /// Podporované operátory:
    ///     Impliciné premenenie na unsigned int
    ///     
    /// Podporované metódy:
    ///     IsCompatible - Ak je táto verzia má rovnakú hodnotu alebo nižšiu ako verzia zadaná v referencii
    ///     
    /// Poznámka: Nižšia hodnota = staršia verzia
    /// </summary>
    public struct FirmwareVersion
    {
        /// <summary>
        /// Base-36 alphabet: a part given in letters is stored as its base-36 number, e.g. "A" as
        /// 10.
        /// </summary>
        private static readonly BaseCharSystemConvert letterConverter =
            new BaseCharSystemConvert("0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ");

        /// <summary>
        /// Hlavná verzia (bez celého čísla)
        /// </summary>
        private readonly uint majorValue;

        public uint major => majorValue;

        /// <summary>
        /// Letter parts are shown back as letters; numeric parts are padded, major to two digits
        /// and the others to three.
        /// </summary>
        public string MajorDisplay => isMajorInLetters ? ConvertNumberToLetter(major) : $"{major:00}";

        /// <summary>
        /// Vedľajšia verzia (bez celého čísla)
        /// </summary>
        private readonly uint minorValue;

        public uint minor => minorValue;

        public string MinorDisplay => isMinorInLetters ? ConvertNumberToLetter(minor) : $"{minor:000}";
        
        /// <summary>
        /// Verzia kompilácie (bez celého čísla)
        /// </summary>
        private readonly uint buildValue;

        public uint buildVersion => buildValue;
        public string BuildVersionDisplay => isBuildInLetters ? ConvertNumberToLetter(buildVersion) : $"{buildVersion:000}";
        private readonly bool isMajorInLetters;
        private readonly bool isMinorInLetters;
        private readonly bool isBuildInLetters;

        /// <summary>
        /// Konštruktor pre Reťazec verzie (Ideálne je dodržať formát major.minor.build, tento regex to akceptuje ale, prijme akýkoľvek reťazec s maximálne 3 najvyššími celými číslami)
        /// </summary>
        public FirmwareVersion(string fwVersion)
        {
            //Inicializácia vlastností na 0
            majorValue = 0;
            minorValue = 0;
            buildValue = 0;
            isMajorInLetters = isMinorInLetters = isBuildInLetters = false;

            if (string.IsNullOrEmpty(fwVersion))
            {
                return;
            }

            // Trim removes every leading and trailing V or v, e.g. "V2.30.1" gives "2", "30", "1".
            var parts = fwVersion.Trim('V', 'v').Split('.');
            // Anything other than two or three parts leaves the version at 0.0.0.
            if (!(parts.Length >= 2 && parts.Length <= 3))
            {
                return;
            }

            majorValue = ParseVersionString(parts[0], out var isMajorLetter);
            isMajorInLetters = isMajorLetter;

            minorValue = ParseVersionString(parts[1], out var isMinorLetter);
            isMinorInLetters = isMinorLetter;

            // With two parts the build stays 0.
            if (parts.Length == 3)
            {
                buildValue = ParseVersionString(parts[2], out var isBuildLetter);
                isBuildInLetters = isBuildLetter;
            }
        }

        /// <summary>
        /// Konštruktor pre reťazce čísel
        /// </summary>
        public FirmwareVersion(string major, string minor, string build)
        {
            majorValue = ParseVersionString(major, out var isMajorLetter);
            isMajorInLetters = isMajorLetter;
            minorValue = ParseVersionString(minor, out var isMinorLetter);
            isMinorInLetters = isMinorLetter;
            buildValue = ParseVersionString(build, out var isBuildLetter);
            isBuildInLetters = isBuildLetter;
        }

        public FirmwareVersion(uint major, uint minor, uint build)
        {
            majorValue = major;
            minorValue = minor;
            buildValue = build;

            isMajorInLetters = isMinorInLetters = isBuildInLetters = false;
        }

        private static uint ParseVersionString(string number, out bool isLetter)
        {
            // Letters take precedence: if a part has any letter, only the first run of letters is
            // used and its digits are ignored.
            if (ParseLetterVersionString(number, out var value))
            {
                isLetter = true;
                return value;
            }

            isLetter = false;

            // Only the first run of digits counts, e.g. "12b" is a letter part but "x7" also is;
            // "7-3" gives 7. No digits or overflow give 0.
            if (!uint.TryParse(Regex.Match(number, @"\d+").Value, out uint valueN))
            {
                return 0;
            }

            return valueN;
        }

        private static string ConvertNumberToLetter(uint value) => letterConverter.LongToBase(value);

        private static bool ParseLetterVersionString(string number, out uint versionString)
        {
            Match match = Regex.Match(number, "[a-zA-Z]+");

            if (match.Success)
            {
                // A long base-36 run can exceed uint and is truncated by this cast.
                versionString = (uint)letterConverter.BaseToLong(match.Value);
                return true;
            }

            versionString = 0;
            return false;
        }

        /// <summary>
        /// Hlavná verzia nesmie byť vyššia ako 99!
        /// </summary>
        public bool IsMajorVersionCorrect => major < 100;
        /// <summary>
        /// Vedľajšia verzia nesmie byť vyššia ako 999!
        /// </summary>
        public bool IsMinorVersionCorrect => minor < 1000;
        /// <summary>
        /// Verzia kompilácie nesmie byť vyššia ako 999!
        /// </summary>
        public bool IsBuildVersionCorrect => buildVersion < 1000;

        /// <summary>
        /// Kontrola formátu verzií (max1 = 99, max2 = 999, max3 = 999)!
        /// </summary>
        public bool IsFormatCorrect => (IsMajorVersionCorrect && IsMinorVersionCorrect && IsBuildVersionCorrect);

        /// <summary>
        /// Celková verzia zmixovaná do jedného čísla pre porovnanie
        /// </summary>
        public uint VersionSum => major * 1000000 + minor * 1000 + buildVersion;

        /// <summary>
        /// Konvertovanie na číslo (unsigned int)
        /// </summary>
        public static implicit operator uint(FirmwareVersion a) => a.VersionSum;

        /// <summary>
        /// Prevod verzie na reťazec vo formáte V.YY.XXX.ZZZ (napr. V.02.330.010)
        /// </summary>
        public override string ToString()
        {
            return "V." + MajorDisplay + "." + MinorDisplay + "." + BuildVersionDisplay;
        }

        /// <summary>
        /// Kontroluje, či verzia je kompatibilná, teda či má správny formát a nie je vyššia ako cieľová verzia.
        /// </summary>
        /// <param name="to">Cieľ kompatibily</param>
        public bool IsCompatible(FirmwareVersion to)
        {
            // Both versions must pass the format check, so the sum comparison cannot be skewed by
            // an oversized part.
            return IsFormatCorrect && to.IsFormatCorrect && (VersionSum <= to.VersionSum);
        }
    }
}
