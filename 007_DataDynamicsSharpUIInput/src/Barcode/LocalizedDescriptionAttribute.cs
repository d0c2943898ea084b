/*
 * Supplies a property description looked up by resource ID, sharing one ResourceManager built from
 * the attribute's namespace and assembly on first use.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Resources;

namespace Barcode
{
	/// <summary>
	/// リソースファイルの説明
	/// </summary>
	[AttributeUsageAttribute(AttributeTargets.All & ~AttributeTargets.GenericParameter)] 
	internal class LocalizedDescriptionAttribute : DescriptionAttribute 
	{ 
		private static ResourceManager resourceManager = null; 

		public LocalizedDescriptionAttribute(string resID) : base(resID) {} 

		public override string Description
		{ 
			get 
			{ 
				if (resourceManager == null) 
				{ 
					System.Type type = GetType(); 
					resourceManager = new ResourceManager(type.Namespace, type.Assembly); 
				} 

				// An ID with no resource gives an empty description.
				string desc = resourceManager.GetString(base.Description, CultureInfo.CurrentCulture); 
				return this.DescriptionValue = desc == null ? "" : desc; 
			} 
		} 
	} 
}
