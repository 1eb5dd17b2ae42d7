/*
 * Models two kinds of server credentials, a username and password pair and a single token, and
 * lets each one write itself out as XML elements. AuthObjectsFactory converts between these
 * objects and the driver's AuthData types in both directions. The two Create overloads mirror each
 * other: null maps to null, the username and password type is tested first, then the token type,
 * and anything else throws NotSupportedException. A new credential kind therefore needs a subclass
 * here and a branch in both overloads, or conversion fails at runtime.
 */
using System;
using System.Xml;
using TORVATRA;
using TORVATRA.Driver.ServiceSharedClasses;

namespace TORVATRA.Configuration.DMsServerAuth
{
    /// <summary>
    /// Base for credential objects; each subclass decides which XML elements stand for it through
    /// WriteToXml.
    /// </summary>
    internal abstract class DMsServerAuthBase : IXmlWritable
    {
        protected DMsServerAuthBase()
        {
        }

        public abstract void WriteToXml(XmlWriter writer);
    }

    internal class DMsServerStdAuth : DMsServerAuthBase
    {
        public DMsServerStdAuth(string username, string password)
        {
            Username = username;
            Password = password;
        }

        public string Username { get; private set; }

        public string Password { get; private set; }

        /// <summary>
        /// Writes two sibling elements, Login then Password, with an empty namespace and opens no
        /// wrapping element, so the caller must have the writer positioned inside its own parent
        /// element.
        /// </summary>
        public override void WriteToXml(XmlWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.WriteStartElement(XmlConfigNodeType.Login, string.Empty);
            // XmlWriter.WriteString writes no text for a null string, so a null Username yields an
            // empty Login element rather than an exception.
            writer.WriteString(Username);
            writer.WriteEndElement();

            writer.WriteStartElement(XmlConfigNodeType.Password, string.Empty);
            writer.WriteString(Password);
            writer.WriteEndElement();
        }
    }

    internal class DMsServerOAuth2WithJWTAuth : DMsServerAuthBase
    {
        public DMsServerOAuth2WithJWTAuth(string token)
        {
            Token = token;
        }

        public string Token { get; private set; }

        public override void WriteToXml(XmlWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Writes only one Token element, again without a wrapper, so the caller supplies the
            // parent.
            writer.WriteStartElement(XmlConfigNodeType.Token, string.Empty);
            writer.WriteString(Token);
            writer.WriteEndElement();
        }
    }

    internal static class AuthObjectsFactory
    {
        /// <summary>
        /// Crates instance of DMxConfig's AuthData taking AuthData object as a parameter.
        /// </summary>
        /// <param name="data">DMsWorkServer's AuthData object.</param>
        /// <returns>Created DMxConfig's AuthData object.</returns>
        internal static DMsServerAuthBase Create(AuthData data)
        {
            if (data == null)
            {
                return null;
            }

            // The as operator returns null on a type mismatch, so a failed test falls through to
            // the next check.
            StdAuthData stdp = data as StdAuthData;

            if (stdp != null)
            {
                return new DMsServerStdAuth(stdp.Username, stdp.Password);
            }

            OAuth2WithJWTData p = data as OAuth2WithJWTData;

            if (p != null)
            {
                return new DMsServerOAuth2WithJWTAuth(p.Token);
            }

            // Any AuthData subclass other than the two handled above ends here; the message embeds
            // the object's ToString result.
            throw new NotSupportedException(string.Format("Following AuthData object is not supported: {0}", data));
        }

        /// <summary>
        /// Creates instance of DMsWorkServer's AuthData taking AuthData object as a parameter.
        /// </summary>
        /// <param name="data">DMxConfig's DMsSourceAuthBase object.</param>
        /// <returns>Created DMsWorkServer's AuthData object.</returns>
        internal static AuthData Create(DMsServerAuthBase data)
        {
            // Null in, null out, matching the other overload, so missing credentials pass through
            // a round trip unchanged.
            if (data == null)
            {
                return null;
            }

            DMsServerStdAuth stdp = data as DMsServerStdAuth;

            if (stdp != null)
            {
                return new StdAuthData(stdp.Username, stdp.Password);
            }

            DMsServerOAuth2WithJWTAuth p = data as DMsServerOAuth2WithJWTAuth;

            if (p != null)
            {
                return new OAuth2WithJWTData(p.Token);
            }

            throw new NotSupportedException(string.Format("Following DMsSourceAuthBase object is not supported: {0}", data));
        }
    }
}
