/*
 * Mutable record of one license check: product, key, owner, evaluation days, usage, expiry and
 * registration, with evaluation fields defaulting to false or zero.
 */
namespace Licensing.Win
{
	internal sealed class LicenseStatus
	{
		public j Product;
		public bool IsLicensed;
		public string LicenseKey;
		public string LicenseOwner;
		public bool IsEvaluation = false;
		public int DaysRemaining = 0;
		public int UsageCount = 0;
		public bool IsExpired = false;
		public bool IsRegistered = false;
	}
}
