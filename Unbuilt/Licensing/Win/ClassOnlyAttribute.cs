/*
 * Declares an empty marker attribute, usable once per assembly and not inherited.
 */
using System;

namespace Licensing.Win
{
	[System.AttributeUsage(System.AttributeTargets.Assembly, Inherited = false, AllowMultiple = false)]
	internal class ClassOnlyAttribute : System.Attribute
	{
	}
}
