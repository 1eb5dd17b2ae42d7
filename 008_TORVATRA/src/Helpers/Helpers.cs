/*
 * Supplies small shared helpers: a generic event-argument wrapper, factories that build Predicate
 * delegates for list searches over servers, languages, model files, elements and tree nodes, and a
 * handler that turns a WebException into log entries and, in most cases, an error dialog. Each
 * predicate factory captures its arguments in a closure, so the returned delegate keeps comparing
 * against the values given when it was built. WebExceptionService.Service chooses a reaction by
 * response type and status code, and falls back to a generic reaction for anything it does not
 * match.
 */
using System;
using System.Net;
using Melrovex.Globalization;

using TORVATRA.Configuration;
using TORVATRA.Driver.Interface;
using TORVATRA.Logger;
using TORVATRA.TLVModels;
using TORVATRA.Wizard;


namespace TORVATRA.Helpers
{
    /// <summary>
    /// Carries one value of any type to event handlers. The value is set only by the constructor
    /// and is read back through Data.
    /// </summary>
    class EventArg<T> : EventArgs
    {
        private T eventData;
        public EventArg(T data) { eventData = data; }
        public T Data { get { return eventData; } }
    }

    static class Predicates
    {
        /// <summary>
        /// The returned delegate uses string.Equals, which is an ordinal, case-sensitive match. A
        /// null item in the searched list throws, because Equals is called on the item itself.
        /// </summary>
        public static Predicate<string> SearchAllObject(string match)
        {
            return
             delegate(string lang)
             {
                 if (lang.Equals(match))
                     return true;
                 return false;
             };
        }

        public static Predicate<DMsServer> SearchAllEditable()
        {
            return delegate(DMsServer source)
            {
                if (source.Editable == true)
                    return true;
                return false;
            };
        }
        
        public static Predicate<DMsServer> SearchAllChecked()
        {
            return delegate(DMsServer source)
             {
                 if (source.Check == true)
                     return true;
                 return false;
             };
        }

        public static Predicate<ILanguage> SearchForLang(string lang)
        {
            return
             delegate(ILanguage file)
             {
                 if (file.Name == lang)
                     return true;
                 return false;
             };
        }

        public static Predicate<IModelFile> SearchForLangFile(string lang)
        {
            return
             delegate(IModelFile file)
             {
                 if (file.Language == lang)
                     return true;
                 return false;
             };
        }

        public static Predicate<DMsServer> SearchSourceFromName(string name)
        {
            return
             delegate(DMsServer source)
             {
                 // Both sides are trimmed and compared ignoring case under the invariant culture,
                 // so a Description of " Main " matches the name "main". A null Description or a
                 // null name throws.
                 if (source.Description.Trim().Equals(name.Trim(), StringComparison.InvariantCultureIgnoreCase))
                     return true;
                 return false;
             };
        }

        public static Predicate<DMsServer> SerachSourcesFromUrl(string path)
        {
            return
            delegate(DMsServer source)
            {
                if (source.Path.Trim().Equals(path.Trim(), StringComparison.InvariantCultureIgnoreCase))
                    return true;
                return false;
            };
        }

        public static Predicate<DMsServer> GetSource(DMsServer source)
        {
            return
            delegate (DMsServer s)
            {
                // Calls Equals on the candidate, so a match means whatever DMsServer's Equals
                // does, which is reference identity unless that class overrides it.
                return s.Equals(source);
            };
        }

        public static Predicate<IElement> FindByNameAndProtocol(string name, string protocol)
        {
            return
            delegate (IElement e)
            {
                // Elements that do not implement IType are skipped rather than causing a throw.
                // Protocol is compared with == and Name with Equals, and both comparisons are
                // case-sensitive.
                IType t = e as IType;
                if (t == null)
                    return false;

                return ((t.Protocol == protocol) && (t.Name.Equals(name)));
            };
        }

        public static Predicate<TreeElement> IsTreeElementEquals(TreeElement compareElement)
        {
            return delegate (TreeElement element) 
            {
                // Compare is called on the captured element, not on the candidate, so
                // compareElement decides what counts as equal.
                return compareElement.Compare(element);
            };
        }
    }

    static class WebExceptionService
    {
        /// <summary>
        /// A null exception is ignored.
        /// </summary>
        public static void Service(WebException exception)
        {
            if (exception != null)
            {
                // Response can be null when no reply arrived at all. In that case neither type
                // test passes and the generic reaction below runs.
                if (exception.Response is HttpWebResponse)
                {
                    HttpWebResponse response = exception.Response as HttpWebResponse;
                    switch (response.StatusCode)
                    {
                        case HttpStatusCode.NotFound:
                            DataModelsNotFound();
                            break;
                        case HttpStatusCode.Forbidden:
                            // A Forbidden status is reported to the user as the server not being
                            // found.
                            ServerDontFound();
                            break;
                        case HttpStatusCode.Unauthorized:
                            UserNotLoginIn(response.ResponseUri.Host);
                            break;
                        default:
                            DefaultService(exception);
                            break;
                    }
                }
                else if (exception.Response is FtpWebResponse)
                {
                    FtpWebResponse response = exception.Response as FtpWebResponse;
                    switch (response.StatusCode)
                    {
                        
                        // FtpStatusCode.Undefined is handled the same way as an HTTP NotFound,
                        // that is, as the data models being missing.
                        case System.Net.FtpStatusCode.Undefined:
                            DataModelsNotFound();
                            break;
                        case System.Net.FtpStatusCode.NotLoggedIn:
                            UserNotLoginIn(exception.Response.ResponseUri.Host);
                            break;
                        default:
                            DefaultService(exception);
                            break;

                    }
                }

                else
                {
                    DefaultService(exception);                   
                }
            }
        }

        /// <summary>
        /// Writes only an info-level log entry and shows no dialog, unlike the other reactions.
        /// </summary>
        public static void UserNotLoginIn(string hostName)
        {
            TORVATRALog.Info(LanguageResources.GetString("UserAnonymousCannotLogIn"));
        }

        static void ServerDontFound()
        {
            TORVATRALog.Error(LanguageResources.GetString("ServerDontFound"));
            TORVATRAWizard.ShowErrorBox(LanguageResources.GetString("Error"), LanguageResources.GetString("ServerDontAnswer"), string.Empty);
        }

        static void DataModelsNotFound()
        {

            TORVATRALog.Error(LanguageResources.GetString("DataModelsNotFoundFromRemoteServer") + " " + LanguageResources.GetString("ServerDontAnswer"));
            TORVATRAWizard.ShowErrorBox(LanguageResources.GetString("Error"), LanguageResources.GetString("ServerDontAnswer"), LanguageResources.GetString("DataModelsNotFoundFromRemoteServer"));

        }

        static void DefaultService(WebException exception)
        {
            TORVATRALog.Error(string.Format("{0} {1}", LanguageResources.GetString("ServerDontAnswer"), string.Empty));
            // The full exception text goes only to the debug log, while the user sees the generic
            // message.
            TORVATRALog.Debug(exception.ToString());
            TORVATRAWizard.ShowErrorBox(LanguageResources.GetString("Error"), LanguageResources.GetString("ServerDontAnswer"), string.Empty);

        }

    }
}
