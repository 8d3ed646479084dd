/*
 * Drives one toggle button that starts or stops the sync process run by FileSyncProcessController,
 * and keeps the button's label and enabled state in step with that process. ExecuteCommand picks
 * Start or Stop from the running and stopping flags. The running flag turns true only when the
 * process controller raises ProcessStarted, and ProcessCompleted or ProcessAborted clears both
 * flags. Flag reads and writes happen under accessLock, and each view model change goes through
 * DispatchUtil.Dispatch. The constructor looks up the process controller and hooks its three
 * events, so that service must be reachable from the parent provider.
 */
using System;
using System.ComponentModel.Design;

using ElvaRia.Upload.Accelerate.Wpf.ViewModels;
using ElvaRia.Upload.Accelerate.UiLogic;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.Controller;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModelControllers
{
    internal class LibrarySyncCommandViewModelController : IDisposable, IServiceProvider
    {
        /// <summary>
        /// Button labels: Sync when idle, Stop while running, and Stopping... from a stop request
        /// until the process reports that it ended.
        /// </summary>
        const string SYNC_TEXT = "Sync";
        const string STOP_TEXT = "Stop";
        const string STOPPING_TEXT = "Stopping...";

        private bool disposed;
        private ServiceContainer services;
        private readonly Object accessLock;
        /// <summary>
        /// Set by the ProcessStarted handler and cleared by the ProcessCompleted and ProcessAborted
        /// handlers, never by ExecuteCommand itself.
        /// </summary>
        private bool running;
        /// <summary>
        /// True from a stop request until the next process event, so extra clicks in that window do
        /// not call Stop again.
        /// </summary>
        private bool stopping;
        /// <summary>
        /// ExecutionAndPublication yields one view model instance even if GetViewModel and an event
        /// handler first read Value at the same moment on different threads.
        /// </summary>
        private readonly Lazy<LibrarySyncCommandViewModel> lazyViewModel;

        #region IDisposable Members

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        #region IServiceProvider Members

        object IServiceProvider.GetService(Type serviceType)
        {
            if (this.services != null)
            {
                return this.services.GetService(serviceType);
            }

            return null;
        }

        #endregion

        #region Constructor / Destructor

        public LibrarySyncCommandViewModelController(IServiceProvider parentProvider)
        {
            // Services not held by this local container are looked up in parentProvider.
            this.services = new ServiceContainer(parentProvider);

            this.accessLock = new Object();
            this.running = false;
            this.stopping = false;
            this.lazyViewModel = new Lazy<LibrarySyncCommandViewModel>(System.Threading.LazyThreadSafetyMode.ExecutionAndPublication);

            FileSyncProcessController fileSyncProcCtrl = this.GetService<FileSyncProcessController>();
            fileSyncProcCtrl.ProcessAborted += fileSyncProcCtrl_ProcessAborted;
            fileSyncProcCtrl.ProcessCompleted += fileSyncProcCtrl_ProcessCompleted;
            fileSyncProcCtrl.ProcessStarted += fileSyncProcCtrl_ProcessStarted;
        }

        ~LibrarySyncCommandViewModelController()
        {
            this.Dispose(false);
        }

        #endregion

        #region Protected Methods

        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                try
                {
                    this.services.Dispose();
                }
                catch
                {
                }

                this.disposed = true;
            }
        }

        #endregion

        #region ExternalInterface Methods

        /// <summary>
        /// Resets the label to Sync and enables the button whatever the running flag says, and
        /// returns the same lazily created instance on every call.
        /// </summary>
        public LibraryViewModel GetViewModel()
        {
            LibrarySyncCommandViewModel vm = this.lazyViewModel.Value;
            DispatchUtil.Dispatch(() =>
            {
                vm.Text = SYNC_TEXT;
                vm.CanExecuteCommand = true;
            });

            return vm;
        }

        /// <summary>
        /// Returns true whatever the running or stopping state.
        /// </summary>
        public bool CanExecuteCommand()
        {
            return true;
        }

        /// <summary>
        /// Example: an idle click calls Start(false) and leaves the label alone. After
        /// ProcessStarted, a click calls Stop and shows a disabled Stopping... button. Later clicks
        /// do nothing until ProcessCompleted or ProcessAborted resets both flags.
        /// </summary>
        public void ExecuteCommand()
        {
            FileSyncProcessController fileSyncProcCtrl = this.GetService<FileSyncProcessController>();

            // The lock keeps this check of running and stopping, and the change to stopping, from
            // interleaving with the three event handlers.
            lock (this.accessLock)
            {
                if (!this.running)
                {
                    fileSyncProcCtrl.Start(false);
                }
                else
                {
                    if (!this.stopping)
                    {
                        this.stopping = true;

                        fileSyncProcCtrl.Stop();

                        DispatchUtil.Dispatch(() =>
                        {
                            LibrarySyncCommandViewModel vm = this.lazyViewModel.Value;
                            vm.CanExecuteCommand = false;
                            vm.Text = STOPPING_TEXT;
                        });
                    }
                }
            }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Enables the button with the Stop label and clears any leftover stopping state.
        /// </summary>
        void fileSyncProcCtrl_ProcessStarted(object sender, EventArgs e)
        {
            lock (this.accessLock)
            {
                this.running = true;
                this.stopping = false;

                DispatchUtil.Dispatch(() =>
                {
                    LibrarySyncCommandViewModel vm = this.lazyViewModel.Value;
                    vm.Text = STOP_TEXT;
                    vm.CanExecuteCommand = true;
                });
            }
        }

        /// <summary>
        /// Returns to idle: both flags are cleared and the button shows Sync and is enabled.
        /// </summary>
        void fileSyncProcCtrl_ProcessCompleted(object sender, EventArgs e)
        {
            lock (this.accessLock)
            {
                this.running = false;
                this.stopping = false;

                DispatchUtil.Dispatch(() =>
                {
                    LibrarySyncCommandViewModel vm = this.lazyViewModel.Value;
                    vm.Text = SYNC_TEXT;
                    vm.CanExecuteCommand = true;
                });
            }
        }

        /// <summary>
        /// Handled the same way as completion; the abort arguments are not read.
        /// </summary>
        void fileSyncProcCtrl_ProcessAborted(object sender, ProcessAbortedEventArgs e)
        {
            lock (this.accessLock)
            {
                this.running = false;
                this.stopping = false;

                DispatchUtil.Dispatch(() =>
                {
                    LibrarySyncCommandViewModel vm = this.lazyViewModel.Value;
                    vm.Text = SYNC_TEXT;
                    vm.CanExecuteCommand = true;
                });
            }
        }

        #endregion
    }
}
