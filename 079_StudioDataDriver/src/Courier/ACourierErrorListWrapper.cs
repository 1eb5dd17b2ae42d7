/*
 * Collects the messages of a Courier operation into the inherited Errors list from one of three
 * sources chosen by mErrorListSource: the native list behind ACourierFileDll, the native list
 * behind ACourierDNPDll, or a text file. InitErrorList runs before the operation and clears the
 * chosen list or creates an empty file. FillErrorList runs afterwards and rebuilds Errors from
 * that same source. Both switches do nothing for a source value they do not list.
 */
using System;
using System.IO;
using System.Runtime.ExceptionServices;
using Melrovex.Globalization;
using System.Runtime.InteropServices;
using System.Diagnostics;

namespace Studio.Data.Driver.Courier
{
	public partial class ACourierErrorListWrapper : AErrorListWrapper
	{
        /// <summary>
        /// Shared by the create, fill and delete steps. CreateErrorListFile and
        /// FillErrorListFromFile both set it to the same literal, so the delete after a fill finds
        /// the file even if this instance never created it.
        /// </summary>
        string mErrorListPath = String.Empty;


        #region Constructors and destructor
        public ACourierErrorListWrapper(ErrorListSource eSource) : base(eSource)
        {

        }

        /// <summary>
        /// On the disposing path, the finally block makes base.Dispose(true) run even when
        /// ReleaseResources throws. The finalizer path skips ReleaseResources and only forwards to
        /// the base.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)]Boolean disposing)
        {
            if (disposing)
            {
                try
                {
                    ReleaseResources();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(disposing);
            }
        }

        void ReleaseResources()
        {

        }
        #endregion

        #region public members inherited
        /// <summary>
        /// Both bridge sources clear the same ACourierFileDll list. They differ only in which text
        /// of each item FillErrorList reads.
        /// </summary>
        public override void InitErrorList()
        {
            switch (mErrorListSource)
            {
                case ErrorListSource.ErrorListFromBridge:
                case ErrorListSource.ErrorListFromBridgeFileLog:
                    this.ClearErrorListFromBridge();
                    break;
                case ErrorListSource.ErrorListFromFile:
                    this.CreateErrorListFile();
                    break;
                case ErrorListSource.ErrorListFromDnp3:
                    this.ClearErrorListFromDnp3();
                    break;
            }
        }


        public override void FillErrorList()
        {
            switch (mErrorListSource)
            {
                case ErrorListSource.ErrorListFromBridge:
                    this.FillErrorListFromBridge();
                    break;
                case ErrorListSource.ErrorListFromBridgeFileLog:
                    this.FillErrorListFromBridgeFileLog();
                    break;
                case ErrorListSource.ErrorListFromFile:
                    this.FillErrorListFromFile();
                    // FillErrorListFromFile catches its own exceptions, so the file is deleted
                    // after every fill, whether or not the read succeeded.
                    this.DeleteErrorListFile();
                    break;
                case ErrorListSource.ErrorListFromDnp3:
                    this.FillErrorListFromDnp3();
                    break;
            }
        }
        #endregion

        #region call to courierErrorListBridge
        private void ClearErrorListFromBridge()
        {
            ACourierFileDll.CourierErrorListClear();
        }

        private void ClearErrorListFromDnp3()
        {
            ACourierDNPDll.CourierErrorListClear();
        }

        /// <summary>
        /// Takes the position handle first, then uses the count to decide how many times
        /// GetNextItem advances it. Each item's text is copied into a managed string and added to
        /// Errors before the item is released. With a count of zero or less no item is read, but
        /// the handle is still released.
        /// </summary>
        private unsafe void FillErrorListFromBridge()
        {
            this.Errors.Clear();

            globalErrorListItemPos* pItemPos = ACourierFileDll.CourierErrorListGetHeadPos();

            int iNbError = ACourierFileDll.CourierErrorListGetCount();
            if (iNbError > 0)
            {
                int iError = iNbError;

                do
                {
                    globalErrorListItem* pItem = ACourierFileDll.CourierErrorListGetNextItem(pItemPos);

                    // Get Message
                    string message = new string(ACourierFileDll.CourierErrorListGetItemText(pItem));
                    this.Errors.Add(message);

                    ACourierFileDll.CourierErrorListReleaseItem(pItem);

                    --iError;

                } while (iError > 0);
            }

            ACourierFileDll.CourierErrorListReleaseItemPos(pItemPos);
        }




        /// <summary>
        /// Same walk over the ACourierFileDll list as FillErrorListFromBridge, but each entry comes
        /// from GetItemLogText instead of GetItemText.
        /// </summary>
        private unsafe void FillErrorListFromBridgeFileLog()
        {
            this.Errors.Clear();

            globalErrorListItemPos* pItemPos = ACourierFileDll.CourierErrorListGetHeadPos();

            int iNbError = ACourierFileDll.CourierErrorListGetCount();
            if (iNbError > 0)
            {
                int iError = iNbError;

                do
                {
                    globalErrorListItem* pItem = ACourierFileDll.CourierErrorListGetNextItem(pItemPos);

                    // Get Message
                    string message = new string(ACourierFileDll.CourierErrorListGetItemLogText(pItem));
                    this.Errors.Add(message);

                    ACourierFileDll.CourierErrorListReleaseItem(pItem);

                    --iError;

                } while (iError > 0);
            }

            ACourierFileDll.CourierErrorListReleaseItemPos(pItemPos);
        }


        /// <summary>
        /// Starts an empty error list file for the operation to write its messages to.
        /// </summary>
        private void CreateErrorListFile()
        {
            // A path starting with a backslash is rooted at the current drive, not the working
            // directory. WriteAllText with an empty string creates the file or truncates an
            // existing one.
            mErrorListPath = "\\log\\ErrorList.eli";
            try
            {
                Directory.CreateDirectory(Path.GetDirectoryName(mErrorListPath));
                System.IO.File.WriteAllText(mErrorListPath, String.Empty);
            }
            catch (Exception exception)
            {
                // Failure is only written to debug output. A later fill then reports the file as
                // inaccessible.
                Debug.WriteLine("ACourierErrorListWrapper : Cannot create file for error list : Exception\n" + exception.ToString());
            }
        }

        private void FillErrorListFromFile()
        {
            mErrorListPath = "\\log\\ErrorList.eli";

            var errorList = this.Errors;
            errorList.Clear();
            try
            {

                StreamReader errorlistFile = new StreamReader(mErrorListPath);
                // Peek returns -1 only at the end of the stream, so each line, including an empty
                // one, becomes one entry. For example, a three-line file gives three messages.
                while (errorlistFile.Peek() >= 0)
                {
                    string message = errorlistFile.ReadLine();
                    errorList.Add(message);
                }

                errorlistFile.Close();
            }
            catch (Exception exception)
            {
                // Lines read before the failure stay in Errors. One localized entry of the form
                // "Title: Message" is appended after them.
                Debug.WriteLine("ACourierErrorListWrapper : Cannot access file with error list : Exception\n" + exception.ToString());
                String Title = Melrovex.Globalization.LanguageResources.GetString("Error");
                String Message = Melrovex.Globalization.LanguageResources.GetString("CannotAccessErrorList");
                errorList.Add(String.Format("{0}: {1}", Title, Message));
            }
        }




        /// <summary>
        /// Same walk as FillErrorListFromBridge, but over the ACourierDNPDll list that
        /// ClearErrorListFromDnp3 empties.
        /// </summary>
        private unsafe void FillErrorListFromDnp3()
        {
            this.Errors.Clear();

            globalErrorListItemPos* pItemPos = ACourierDNPDll.CourierErrorListGetHeadPos();

            int iNbError = ACourierDNPDll.CourierErrorListGetCount();
            if (iNbError > 0)
            {
                int iError = iNbError;

                do
                {
                    globalErrorListItem* pItem = ACourierDNPDll.CourierErrorListGetNextItem(pItemPos);

                    // Get Message
                    string message = new string(ACourierDNPDll.CourierErrorListGetItemText(pItem));
                    this.Errors.Add(message);

                    ACourierDNPDll.CourierErrorListReleaseItem(pItem);

                    --iError;

                } while (iError > 0);
            }

            ACourierDNPDll.CourierErrorListReleaseItemPos(pItemPos);
        }


        private void DeleteErrorListFile()
        {
            try
            {
                // File.Delete does not throw for an absent file. Other failures are only written
                // to debug output.
                System.IO.File.Delete(mErrorListPath);
            }
            catch (Exception exception)
            {
                Debug.WriteLine("ACourierErrorListWrapper : Cannot delete file with error list : Exception\n" + exception.ToString());
            }
        }
        #endregion

	}
}
