/*
 * Reads the tree's localized strings from the assembly's embedded resources and feeds them to
 * property descriptions and categories.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Resources;

namespace Infragistics.Win.UltraWinTree
{
	#region SR

	// The tree's strings (Strings.resx).
	internal static class SR
	{
		/// <summary>
		/// One shared manager is created on SR's first use; the base name must match the embedded
		/// resource's name.
		/// </summary>
		private static readonly ResourceManager resources =
			new ResourceManager( "Infragistics.Win.UltraWinTree.Strings", typeof( SR ).Assembly );

		internal static string GetString( string name )
		{
			// Looks up text in the current UI culture at the time of the call; a missing name
			// gives null.
			return resources.GetString( name, CultureInfo.CurrentUICulture );
		}
	}

	#endregion SR

	#region LocalizedDescriptionAttribute

	// A description read from the tree's strings by key.
	[AttributeUsage( AttributeTargets.Property )]
	internal sealed class LocalizedDescriptionAttribute : DescriptionAttribute
	{
		/// <summary>
		/// The description is looked up once, when the attribute is constructed.
		/// </summary>
		internal LocalizedDescriptionAttribute( string key ) : base( SR.GetString( key ) )
		{
		}
	}

	#endregion LocalizedDescriptionAttribute

	#region LocalizedCategoryAttribute

	// A category read from the tree's strings by key.
	[AttributeUsage( AttributeTargets.Property )]
	internal sealed class LocalizedCategoryAttribute : CategoryAttribute
	{
		/// <summary>
		/// Stores the key as the category; CategoryAttribute swaps it for the localized text the
		/// first time Category is read, and keeps the key if GetLocalizedString returns null.
		/// </summary>
		internal LocalizedCategoryAttribute( string key ) : base( key )
		{
		}

		protected override string GetLocalizedString( string value )
		{
			return SR.GetString( value );
		}
	}

	#endregion LocalizedCategoryAttribute
}
