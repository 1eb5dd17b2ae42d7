/*
 * Represents the version, revision and release attributes of an SCL document's root element and
 * orders them, so model code can check whether a file falls in a schema range. Versions are built
 * from an element, where a missing version defaults to the first-edition value, or from a
 * colon-separated string. Equality and hashing go through the "version:revision:release" string,
 * while the ordering operators compare parts as strings, not numbers.
 */
using System;
using System.Xml.Linq;

namespace SclMng.Core
{
    public class SclSchemaVersion
    {
        private string Version_;
        private string Revision_;
        private string Release_;
        static NLog.Logger logger = NLog.LogManager.GetCurrentClassLogger();

        public string Version
        {
            get
            {
                return Version_;
            }

        }
        public string Revision
        {
            get
            {
                return Revision_;
            }

        }
        public string Release
        {
            get
            {
                return Release_;
            }

        }
        private SclSchemaVersion(string version, string revision, string release)
        {
            Version_ = version;
            Revision_ = revision;
            Release_ = release;
        }
        private static readonly string strVersionEd1 = "2003";
        /// <summary>
        /// Ed1 holds only a version. Ed2 parses to version "2007", revision "A" and an empty
        /// release, because the trailing colon yields a third, empty part.
        /// </summary>
        public static readonly SclSchemaVersion SclSchemeVersionEd1 = SclSchemaVersion.Build(strVersionEd1);
        public static readonly SclSchemaVersion SclSchemeVersionEd2 = SclSchemaVersion.Build("2007:A:");
        /// <summary>
        /// Missing revision or release attributes leave those fields null; only the version falls
        /// back to the edition-one string.
        /// </summary>
        private SclSchemaVersion(XElement xElement)
        {
            XAttribute vxa = xElement.Attribute("version");
            XAttribute rxa = xElement.Attribute("revision");
            XAttribute axa = xElement.Attribute("release");
            Version_ = vxa != null ? vxa.Value : strVersionEd1;
            if (rxa != null)
            {
                Revision_ = rxa.Value;
            }
            if (axa != null)
            {
                Release_ = axa.Value;
            }
        }

        /// <summary>
        /// Splits on ':' and accepts one to three parts; more than three returns null. Example:
        /// "2007:B:1" fills all three fields, while "2003" gives a version only.
        /// </summary>
        public static SclSchemaVersion Build(string strVersion)
        {
            SclSchemaVersion ret = null;
            string[] vals = strVersion.Split(':');
            if (vals.Length <= 3 && vals.Length >= 1)
            {
                if (vals.Length == 3)
                {
                    ret = Build(vals[0], vals[1], vals[2]);
                }
                else if (vals.Length == 2)
                {
                    ret = Build(vals[0], vals[1]);
                }
                if (vals.Length == 1)
                {
                    ret = Build(vals[0], null, null);
                }

            }
            return ret;
        }
        public static SclSchemaVersion Build(string version, string revision = null, string release = null)
        {
            return new SclSchemaVersion(version, revision, release);
        }
        public static SclSchemaVersion Build(XElement sclDoc)
        {
            return new SclSchemaVersion(sclDoc);

        }
        /// <summary>
        /// Null parts format as empty, so Build("2003") gives "2003::" and compares equal to
        /// Build("2003::"), even though one stores nulls and the other empty strings.
        /// </summary>
        public string StringValue()
        {
            return String.Format("{0}:{1}:{2}", this.Version, this.Revision, this.Release);

        }
        public override bool Equals(object obj)
        {

            SclSchemaVersion sclDef = obj as SclSchemaVersion;
            bool ret = true;
            if (sclDef == null)
            {
                ret = false;
            }
            else ret = sclDef.StringValue().Equals(StringValue());
            return ret;
        }
        public override int GetHashCode()
        {
            return StringValue().GetHashCode();
        }

        /// <summary>
        /// Compares version, then revision, then release with string CompareTo. A part counts as
        /// equal when either side is null, and fully equal values return false. Example: 2007:B:
        /// against 2007:A: gives version 0 and revision positive, so the result is true.
        /// </summary>
        public static bool operator > (SclSchemaVersion a, SclSchemaVersion b)
        {
            bool ret = true;
            int vercomp = 0;
            int revision = 0;
            int release = 0;

            if (a != null & b != null && a.Version != null && b.Version != null)
            {
                vercomp = a.Version.CompareTo(b.Version);
            }
            if (a != null & b != null && a.Revision != null && b.Revision != null)
            {
                revision = a.Revision.CompareTo(b.Revision);
            }
            if (a != null & b != null && a.Release != null && b.Release != null)
            {
                release = a.Release.CompareTo(b.Release);
            }
            if (vercomp < 0)
            {
                ret = false;
            }
            else if (vercomp > 0)
            {
                ret = true;
            }
            else if (revision < 0)
            {
                ret = false;
            }
            else if (revision > 0)
            {
                ret = true;
            }
            else if (release <= 0)
            {
                ret = false;
            }
            else if (release > 0)
            {
                ret = true;
            }

            return ret;
        }

        /// <summary>
        /// Defined as neither greater nor equal. The left operand must not be null, since Equals is
        /// called on it.
        /// </summary>
        public static bool operator <(SclSchemaVersion a, SclSchemaVersion b)
        {
            bool ret = true;
            if (a > b || a.Equals(b))
            {
                ret = false;
            }
            return ret;
        }

        /// <summary>
        /// Looks only at Version and ignores revisions and releases, so 2007:A: &gt;= 2007:B: is
        /// true.
        /// </summary>
        public static bool operator >=(SclSchemaVersion a, SclSchemaVersion b)
        {
            bool ret = true;

            int vercomp = a.Version.CompareTo(b.Version);
            if (vercomp == 0)
            {
                ret = true;
            }
            else if (vercomp < 0)
            {
                ret = false;
            }
            return ret;
        }


        /// <summary>
        /// Mirrors &gt;=, again comparing Version alone.
        /// </summary>
        public static bool operator <=(SclSchemaVersion a, SclSchemaVersion b)
        {
            bool ret = true;

            int vercomp = a.Version.CompareTo(b.Version);
            if (vercomp == 0)
            {
                ret = true;
            }
            else if (vercomp > 0)
            {
                ret = false;
            }
            return ret;
        }
        /// <summary>
        /// Produces the same text as StringValue, built by concatenation.
        /// </summary>
        public string GetValue()
        {
            return this.Version + ":" + this.Revision + ":" + this.Release;

        }

        /// <summary>
        /// Bounds are inclusive, and either may be null to leave that side open; for example,
        /// 2007:B: lies between 2007:A: and null.
        /// </summary>
        public bool IsBetween(SclSchemaVersion min, SclSchemaVersion max)
        {
            bool ret = false;
            if (min == null)
            {
                if (this < max || this.Equals(max))
                {
                    ret = true;
                }
            }
            else if (max == null)
            {
                if (this > min || this.Equals(min))
                {
                    ret = true;
                }
            }
            else
            {
                if (this < max || this.Equals(max))
                {
                    if (this > min || this.Equals(min))
                    {
                        ret = true;
                    }
                }

            }


            return ret;
        }

    }

    public class SclSchema
    {
        /// <summary>
        /// Reads the version from the document's root element.
        /// </summary>
        static public SclSchemaVersion GetVersion(XDocument sclDoc)
        {
            return SclSchemaVersion.Build(sclDoc.Root);
        }

    }
}
