/*
 * Routes messages to recipients by the exact static type used as TMessage. Register stores a
 * recipient with its callback under that type, Send invokes every callback stored under it, and
 * Unregister drops a recipient's entries for one type. The dictionary is created on the first
 * Register, so Send or Unregister before any registration does nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Lorvenia.MVVM.Communication;
using Lorvenia.MVVM.Interface.Services;

namespace Lorvenia.MVVM.Services
{
    public class MessengerService : IMessengerService
    {
        private IDictionary<Type, List<ActionDetails>> _recipients;

        /// <summary>
        /// Registering the same recipient twice for a type adds two entries, so its callback runs
        /// twice per Send. Sending a derived message as its base type reaches only the base-type
        /// registrations.
        /// </summary>
        public void Register<TMessage>(object recipient, Action<TMessage> action)
        {
            var messageType = typeof(TMessage);
            if (_recipients == null)
            {
                _recipients = new Dictionary<Type, List<ActionDetails>>();
            }

            if (!_recipients.ContainsKey(messageType))
            {
                var recipients = new List<ActionDetails>();
                var actionDetails = new ActionDetails<TMessage>(recipient, action);
                recipients.Add(actionDetails);

                _recipients.Add(messageType, recipients);
            }
            else
            {
                var actionDetails = new ActionDetails<TMessage>(recipient, action);
                _recipients[messageType].Add(actionDetails);
            }
        }

        public void Unregister<TMessage>(object recipient)
        {
            Type type = typeof(TMessage);
            if (_recipients == null || !_recipients.ContainsKey(type))
            {
                return;
            }

            // Removes every entry for this recipient under TMessage, duplicates included; entries
            // under other message types stay.
            _recipients[type].RemoveAll(x => x.Target == recipient);
        }

        public void Send<TMessage>(TMessage args)
        {
            Type type = typeof(TMessage);
            List<ActionDetails> listeners = null;
            if (_recipients != null && _recipients.ContainsKey(type))
            {
                // Dispatch runs over a copy, so callbacks that register or unregister during Send
                // do not disturb the loop. A recipient added during dispatch is first called on
                // the next Send.
                listeners = _recipients[type].Take(_recipients[type].Count).ToList();
            }

            if (listeners != null)
            {
                foreach (ActionDetails listener in listeners.Take(listeners.Count).ToList())
                {
                    (listener as ActionDetails<TMessage>).ExecuteWithObject(args);
                }
            }
        }
    }
}
