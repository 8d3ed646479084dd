/*
 * Shows a message on a registered message view model and collapses it again after 8000 ms, with
 * each newer message on the same view model restarting that period. Every display bumps a
 * per-view-model counter and queues a thread-pool item that sleeps for the delay. The item hides
 * the message only if the counter still holds the id it was given, so an older item never hides a
 * newer message.
 */
using System;
using System.ComponentModel.Design;
using System.Windows;
using ElvaRia.LocalCache.Manager.ViewModels;
using System.Collections.Generic;
using ElvaRia.Upload.Components;

namespace ElvaRia.LocalCache.Manager.ViewModelControllers
{
    class MessageViewModelDisplayer : IDisposable, IServiceProvider
    {
        #region IDisposable members

        private bool disposed;

        public void Dispose ()
        {
            Dispose (true);
            GC.SuppressFinalize (this);
        }

        protected virtual void Dispose (bool disposing)
        {
            if (!disposed)
            {
                try
                {
                    services.Dispose ();
                }
                catch
                {
                }

                disposed = true;
            }                
        }

        #endregion

        #region IServiceProvider members

        object IServiceProvider.GetService (Type serviceType)
        {
            return (services != null) ? services.GetService (serviceType) : null;
        }

        #endregion

        ServiceContainer services = null;

        /// <summary>
        /// Milliseconds passed to Thread.Sleep before a shown message is collapsed.
        /// </summary>
        private int _messageDisplayDuration;
        private Dictionary<MessageViewModel, MessageTrack> _messageTracks;

        public MessageViewModelDisplayer (IServiceProvider parentProvider)
        {
            services = new ServiceContainer (parentProvider);

            _messageDisplayDuration = 8000;
            _messageTracks = new Dictionary<MessageViewModel, MessageTrack> ();
        }

        ~MessageViewModelDisplayer ()
        {
            Dispose (false);
        }

        /// <summary>
        /// Registering twice keeps the existing track, so its counter is not reset.
        /// </summary>
        public void Register (MessageViewModel viewModel)
        {
            if (!_messageTracks.ContainsKey (viewModel))
            {
                var messageTrack = new MessageTrack ();
                _messageTracks.Add (viewModel, messageTrack);
            }
        }

        public void DisplayMessage (MessageViewModel viewModel, string message)
        {
            if (!_messageTracks.ContainsKey (viewModel))
                return;

            // Null, empty or identical text is ignored, so repeating the current message neither
            // shows it again nor extends its display time.
            if (viewModel.Message == message || string.IsNullOrEmpty (message))
                return;

            var messageTrack = _messageTracks[viewModel];
            // Interlocked.Increment needs a ref to a field, which is why MessageTrack is a class
            // with a plain public field shared with the queued work item.
            var messageId = System.Threading.Interlocked.Increment (ref messageTrack.lastMessageId);

            lock(messageTrack)
            {
                viewModel.MessageVisibility = Visibility.Visible;
                viewModel.Message = message;
            }

            System.Threading.ThreadPool.QueueUserWorkItem (state =>
            {
                System.Threading.Thread.Sleep (_messageDisplayDuration);

                // Example: message A takes id 1 at 0 s and B takes id 2 at 5 s; A's item wakes at
                // 8 s, sees 2 and leaves B visible, and B's item collapses it at 13 s. The test is
                // repeated under the same lock that guards showing a message.
                if (messageId == messageTrack.lastMessageId)
                {
                    lock (messageTrack)
                    {
                        if (messageId == messageTrack.lastMessageId)
                            viewModel.MessageVisibility = Visibility.Collapsed;
                    }
                }
            });
        }

        private class MessageTrack
        {
            public long lastMessageId = 0 ;
        }

    }
}
