#region ** imports
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Resources;
#endregion

namespace App.Util.Localization 
{
	/// <summary>
	/// Extends the design-time description to support 
	/// runtime localization of the <see cref="Description"/>.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class LocalizedDescriptionAttribute : DescriptionAttribute
	{
		/// <summary>
		/// Holds the lookup key until the first Description read. Null afterwards means the lookup
		/// has already run.
		/// </summary>
		private string _id = null;
		/// <summary>
		/// Initializes a new instance of the <see cref="LocalizedDescriptionAttribute"/> class.
		/// </summary>
		/// <param name="key">Unique key for localization lookup.</param>
		public LocalizedDescriptionAttribute(string key)
		{
			_id = key;
			// The key also serves as the fallback text when no localized string is found.
			base.DescriptionValue = key;
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="LocalizedDescriptionAttribute"/> class.
		/// </summary>
		/// <param name="key">Unique key for localization lookup.</param>
		/// <param name="description">Default description.</param>
		public LocalizedDescriptionAttribute(string key, string description)
		{
			_id = key;
			base.DescriptionValue = description;
		}

		/// <summary>
		/// Gets a description of the attribute.
		/// </summary>
		public override string Description
		{
			get
			{
				if (_id != null)
				{
					string localized = C1Localizer.GetString(_id);
					if (localized != null)
						base.DescriptionValue = localized;
					// Cleared so the lookup runs only once. Later reads return the stored text
					// even if the culture changes.
					_id = null;
				}
				return base.Description;
			}
		}
	}

	/// <summary>
	/// Extends the design time category to support 
	/// runtime localization of the <see cref="CategoryAttribute.Category"/>.
	/// </summary>
	[AttributeUsage(AttributeTargets.All)]
	internal class LocalizedCategoryAttribute : CategoryAttribute
	{
		/// <summary>
		/// Caches the resolved category name. Null means it has not been resolved yet.
		/// </summary>
		private string _location = null;
		/// <summary>
		/// Initializes a new instance of the <see cref="LocalizedCategoryAttribute"/> class.
		/// </summary>
		/// <param name="name">Default category name.</param>
		public LocalizedCategoryAttribute(string name) : base(name)
		{
		}

		/// <summary>
		/// Overrides the <see cref="CategoryAttribute.GetLocalizedString"/> to support localization.
		/// </summary>
		/// <param name="value">Original category name.</param>
		/// <returns>Localized <see cref="CategoryAttribute.Category"/> name.</returns>
		protected override string GetLocalizedString(string value)
		{
			if (_location != null)
			{
				return _location;
			}
			else
			{
				// A null result falls back to the original name, which is then cached so the
				// lookup is not repeated.
				_location = C1Localizer.GetLocCategory(value);
				if (_location == null)
				{
					_location = value;
				}
				return _location;
			}
		}
	}
}
