using System;

namespace ElvaRia.VelreZa
{
	/// <summary>
	/// An exception class to represent a failed call because of a missing component of things
	/// </summary>
	public class MissingComponentException : VelreZaException
	{
		/// <summary>
		/// Holds the name of the required component whose absence made the call fail, as given by
		/// the thrower.
		/// </summary>
		private String missingComponent;
		public String MissingComponent
		{
			get{ return missingComponent; }
		}
		public MissingComponentException(int hr, string message,  String missingComponent) : base(hr, message)
		{
			this.missingComponent = missingComponent;
		}
	}
}
