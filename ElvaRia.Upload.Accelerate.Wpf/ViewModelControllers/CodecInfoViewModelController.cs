using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Threading;
using ElvaRia.Upload.Adapters;
using ElvaRia.Upload.Components;
using ElvaRia.Upload.Accelerate.UiLogic;
using ElvaRia.Upload.Accelerate.Wpf.ViewModels;

namespace ElvaRia.Upload.Accelerate.Wpf.ViewModelControllers
{
	/// <summary>
	/// The class which defines the controller for the Codec view model
	/// </summary>
	internal class CodecInfoViewModelController : IServiceProvider ,IDisposable
	{
		private bool disposed = false;
		private ServiceContainer services;
		private Lazy<CodecInfoViewModel> viewModel;
		
		/// <summary>
		/// The initialization constructor
		/// </summary>
		/// <param name="parentProvider">The parent service provider</param>
		public CodecInfoViewModelController(IServiceProvider parentProvider)
		{
			this.services = new ServiceContainer(parentProvider);
			// ExecutionAndPublication creates the view model once, with its parameterless
			// constructor. This holds even if GetViewModel and a dispatched update race to read
			// Value first.
			this.viewModel = new Lazy<CodecInfoViewModel>(LazyThreadSafetyMode.ExecutionAndPublication);
			
			var codecInfo = this.GetService<CodecInfo>();
			// The subscription is made in the constructor, so CodecInfo must already be resolvable
			// from the parent when this controller is built.
			codecInfo.PropertyChanged += new PropertyChangedEventHandler(codecInfo_PropertyChanged);
		}
		
		/// <summary>
		/// Return the view model of the controller
		/// </summary>
		/// <returns>the view model instance</returns>
		public LibraryViewModel GetViewModel()
		{
			return this.viewModel.Value;
		}
		
		private void UpdateHardwareAccelerationInUseText(bool inUse)
		{
		    var msg = (string) null;
			if (inUse)
			{
				msg = "hardware acceleration in use";
			}
			else
			{
				msg = "hardware acceleration not available";
			}
			// The view model is touched only on the UI thread. If no one has asked for it yet,
			// Value creates it there.
			DispatchUtil.Dispatch(() =>
			{
				viewModel.Value.HardwareAccelerationInUse = inUse;
				viewModel.Value.HardwareAccelerationInUseText = msg;
			});
		}
		
		#region -- CodecInfo event handlers --

		private void codecInfo_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "HardwareAccelerationInUse")
			{
				var codecInfo = (CodecInfo)sender;
				// A null HardwareAccelerationInUse leaves the current flag and text unchanged.
				if (codecInfo.HardwareAccelerationInUse.HasValue)
				{
					UpdateHardwareAccelerationInUseText(codecInfo.HardwareAccelerationInUse.Value);
				}
			}
		}
		#endregion
		
		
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
					this.services.Dispose();
				}
				catch
				{
				}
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
		
		object IServiceProvider.GetService(Type serviceType)
		{
			if (this.services != null)
			{
				return this.services.GetService(serviceType);
			}
			return null;
		}
		
		~CodecInfoViewModelController()
		{
			this.Dispose(false);
		}
	}
}
