using System;
using System.ComponentModel.Design;
using System.Windows;
using System.Windows.Input;
using ElvaRia.Upload.Accelerate.DataContracts;
using ElvaRia.Upload.Accelerate.UiLogic;
using ElvaRia.Upload.Accelerate.Wpf.Commands;
using ElvaRia.Upload.Accelerate.Wpf.ViewModelControllers;
using ElvaRia.Upload.Adapters;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Components.Controller;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewControllers
{
	/// <summary>
	/// The class which defines the controller for process commands
	/// </summary>
	internal class ProcessCommandsController : IDisposable, IServiceProvider
	{
		private bool disposed = false;
		private ServiceContainer services;
		
		/// <summary>
		/// The initialization constructor
		/// </summary>
		/// <param name="parentProvider">The parent service provider</param>
		public ProcessCommandsController(IServiceProvider parentProvider)
		{
			// The controller's own container is chained to the parent, so every GetService call
			// here is answered by the parent provider.
			this.services = new ServiceContainer(parentProvider);
		}
		
		/// <summary>
		/// Bind the commands to the UI element
		/// </summary>
		/// <param name="ui"></param>
		public void BindCommands(UIElement ui)
		{
			//binding the record synchronize command
			var synchronizingBinding = new CommandBinding(ProcessCommands.SynchronizeRecords);
			// The bindings act only on commands routed through ui or its descendants. Each call
			// adds another pair of bindings, so call this once per element.
			synchronizingBinding.CanExecute += new CanExecuteRoutedEventHandler(synchronizingBinding_CanExecute);
			synchronizingBinding.Executed += new ExecutedRoutedEventHandler(synchronizingBinding_Executed);
			ui.CommandBindings.Add(synchronizingBinding);

			//binding the record synchronize and cancel command
			var synchronizingAndCancelBinding = new CommandBinding(ProcessCommands.SynchronizeAndCancelRecords);
			synchronizingAndCancelBinding.CanExecute += new CanExecuteRoutedEventHandler(synchronizingAndCancelBinding_CanExecute);
			synchronizingAndCancelBinding.Executed += new ExecutedRoutedEventHandler(synchronizingAndCancelBinding_Executed);
			ui.CommandBindings.Add(synchronizingAndCancelBinding);
		}
		
		private void synchronizingBinding_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			var fileSyncController = this.GetService<FileSyncProcessController>();
			// Start is offered only while no sync run is in progress, so a second run cannot be
			// started over a running one.
			e.CanExecute = !fileSyncController.Running;
		}

		private void synchronizingBinding_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			var fileSyncController = this.GetService<FileSyncProcessController>();
			fileSyncController.Start(false);
		}
		
		private void synchronizingAndCancelBinding_CanExecute(object sender, CanExecuteRoutedEventArgs e)
		{
			var syncCommandViewModelController = this.GetService<LibrarySyncCommandViewModelController>();
			// The combined sync/cancel command leaves both its availability and its action to the
			// view-model controller. That controller is looked up on every query.
			e.CanExecute = syncCommandViewModelController.CanExecuteCommand();
		}

		private void synchronizingAndCancelBinding_Executed(object sender, ExecutedRoutedEventArgs e)
		{
			var syncCommandViewModelController = this.GetService<LibrarySyncCommandViewModelController>();
			syncCommandViewModelController.ExecuteCommand();
		}

		#region -- IDisposable Implementation --

		/// <summary>
		/// Releases the unmanaged resources used by this UI element and optionally releases thhe managed resources
		/// </summary>
		/// <param name="disposing">A value indicates whether the method was explicitly invoked</param>
		protected virtual void Dispose(bool disposing)
		{
			if (!this.disposed)
			{
				try
				{
					// Only this controller's own container is disposed. The parent provider and
					// the services it holds are not affected.
					this.services.Dispose();
				}
				catch
				{
				}
				// The flag is set even if Dispose threw, so later calls do nothing.
				this.disposed = true;
			}
		}

		/// <summary>
		/// Performs application-defined tasks associated with freeing, releasing, or
		/// resetting unmanaged resources.
		/// </summary>
		/// <filterpriority>2</filterpriority>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion
		
		/// <summary>
		/// This is an explicit implementation, so lookups must go through IServiceProvider, as the
		/// GetService&lt;T&gt; calls in this class do.
		/// </summary>
		object IServiceProvider.GetService(Type serviceType)
		{
			if (this.services != null)
			{
				return this.services.GetService(serviceType);
			}
			return null;
		}
		
		~ProcessCommandsController()
		{
			this.Dispose(false);
		}
	}
}
