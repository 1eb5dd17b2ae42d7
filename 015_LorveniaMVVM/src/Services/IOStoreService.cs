/*
 * Loads the converter's list of conversion templates on a background task and keeps it in
 * ConversionTemplatesPaths. InitializeAsync is fire-and-forget: when loading ends it sets
 * Initialized, stores the list and raises TemplatesReady. Reload replaces the list without raising
 * the event. RemoveFile deletes one file and discards any exception the delete throws.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface;

namespace Lorvenia.MVVM.Services
{
    public class IOStoreService
    {
        private readonly Converter _converter;

        public delegate void TemplatesEventArgsHandler(object sender, TemplatesEventArgs e);

        public bool Initialized { get; set; }
        public event TemplatesEventArgsHandler TemplatesReady;

        public IEnumerable<IConversionTemplateInfo> ConversionTemplatesPaths { get; set; } =
            new List<IConversionTemplateInfo>();

        public IOStoreService(Converter converter)
        {
            _converter = converter;
        }

        public void InitializeAsync()
        {
            // The method returns before loading finishes, so callers learn of completion only
            // through TemplatesReady or Initialized. The continuation, and so the handlers, may
            // run on a thread other than the caller's.
            Task.Run(() => { return _converter.GetConversionTemplateList(); })
                .ContinueWith(x =>
                {
                    // If GetConversionTemplateList throws, an empty list is used, so Initialized
                    // still becomes true and the event still fires, with an empty payload.
                    var templates = x.Exception == null
                        ? x.Result
                        : new List<IConversionTemplateInfo>();
                    // State is updated before the event is raised, so handlers that read
                    // ConversionTemplatesPaths or Initialized already see the new values.
                    Initialized = true;
                    ConversionTemplatesPaths = templates;
                    TemplatesReady?.Invoke(this, new TemplatesEventArgs(templates));
                });
        }

        public async Task Reload()
        {
            // Unlike InitializeAsync, an exception from the converter reaches the awaiting caller
            // and leaves the previous list in place.
            ConversionTemplatesPaths = await Task.Run(() => { return _converter.GetConversionTemplateList(); });
        }

        public void RemoveFile(string absolutePath)
        {
            try
            {
                File.Delete(absolutePath);
            }
            catch
            {
                // ignored
            }
        }
    }

    public class TemplatesEventArgs : EventArgs
    {
        public TemplatesEventArgs(IEnumerable<IConversionTemplateInfo> payload)
        {
            Payload = payload;
        }

        public IEnumerable<IConversionTemplateInfo> Payload { get; set; }
    }
}
