using System;

namespace ElvaRia.Upload.Accelerate.Wpf.Models
{
	/// <summary>
	/// The class which holds the time span information
	/// </summary>
	internal class TimeSpanInfo
	{
		/// <summary>
		/// Gets or sets the start time
		/// </summary>
		public DateTime? StartTime {get;set;}

		/// <summary>
		/// Gets or sets the end time
		/// </summary>
		public DateTime? EndTime {get;set;}
	}
}
