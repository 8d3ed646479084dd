using System.Windows.Input;
using ElvaRia.Upload.Accelerate.DataContracts;

namespace ElvaRia.Upload.Accelerate.Wpf.Commands
{
	/// <summary>
	/// The class which defines the process commands
	/// </summary>
	internal static class ProcessCommands
	{
		private static RoutedUICommand synchronizeRecords;
		private static RoutedUICommand syncAndCancelRecords;
		
		// Static constructor to initialise the RoutedUICommands
		static ProcessCommands()
		{
			// Both commands carry the same display text "Synchronise". Command bindings and input
			// bindings tell them apart by the command name and owner type given here.
			synchronizeRecords = new RoutedUICommand("Synchronise", "SynchronizeRecords", typeof(ProcessCommands));
			syncAndCancelRecords = new RoutedUICommand("Synchronise", "SynchronizeAndCancelRecords", typeof(ProcessCommands));
		}
		
		/// <summary>
		/// Defines the command used to synchronise a record
		/// </summary>
		public static RoutedUICommand SynchronizeRecords
		{
			get
			{
				return synchronizeRecords;
			}
		}
		
		/// <summary>
		/// Defines the command used to do synchronise and cancel process
		/// </summary>
		public static RoutedUICommand SynchronizeAndCancelRecords
		{
			get
			{
				return syncAndCancelRecords;
			}
		}
	}
}
