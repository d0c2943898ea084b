using System;
using System.Windows.Forms ;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;
using System.Resources;

namespace DataDynamics.InternalClasses
{
	/*
	 *	This attribute allows the specification of a ResourceKey for a property's category
	 *  the ReourceKey will be used to get a localized string for the property's catagory from the Resourece DLL
	*/
	[AttributeUsage(AttributeTargets.Property, Inherited = false, AllowMultiple = false)]
	public class LocalizedCategoryAttribute : CategoryAttribute
	{
		/// <summary>
		/// The key is kept by the base class, which calls GetLocalizedString when the category is
		/// first read.
		/// </summary>
		public LocalizedCategoryAttribute(string categoryKey) : base(categoryKey){}

		/// <summary>
		/// Walks the UI culture's parent chain, e.g. de-AT then de. The invariant culture is never
		/// queried. A null result makes CategoryAttribute show the key itself.
		/// </summary>
		protected override string GetLocalizedString(string key)
		{
			ResourceManager myManager = new ResourceManager("DataDynamics.Shared.Resources.CategoryAttribute",
                Assembly.GetExecutingAssembly());

			string myReturn = null;

			CultureInfo myCulture = CultureInfo.CurrentUICulture;

			while((myReturn == null) && (myCulture != CultureInfo.InvariantCulture))
			{
			    myReturn = (string)myManager.GetObject(key, myCulture);
			    myCulture = myCulture.Parent;
			}

			return myReturn;
		}
	}

	/*
	 *	This class allows the specification of a ResourceKey for a property's description
	 *  the ReourceKey will be used to get a localized string for the property's Description from the Resourece DLL
	*/
	public class LocalizedDescriptionAttribute : DescriptionAttribute
	{
		public LocalizedDescriptionAttribute(string descriptionKey):base(descriptionKey)
		{
			// Resolved once, at construction, with the UI culture current at that moment.
			this.DescriptionValue = GetLocalizedString(descriptionKey);
		}

		private string GetLocalizedString(string key)
		{
			ResourceManager myManager = new ResourceManager("DataDynamics.Shared.Resources.DescriptionAttribute",
				Assembly.GetExecutingAssembly());

			string myReturn = null;

			CultureInfo myCulture = CultureInfo.CurrentUICulture;

			while((myReturn == null) && (myCulture != CultureInfo.InvariantCulture))
			{
				myReturn =(string) myManager.GetObject(key, myCulture);
				myCulture = myCulture.Parent ;
			}

			return myReturn ;
		}
	}
}
