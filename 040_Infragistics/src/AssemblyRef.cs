/*
 * Holds the docking assembly's string constants: the resource base name, the assembly and product
 * names, the build configuration and the strong name of the shared design-time assembly.
 */
#region Using directives

using System;
using System.Reflection;
using Infragistics.Shared;
using System.ComponentModel;

#endregion // Using directives

internal class AssemblyRef
{
	#region Class Declarations

	/// <summary>
	/// Base resource name
	/// </summary>
	public const string BaseResourceName = "Infragistics.Win.UltraWinDock.strings";
	internal const string AssemblyPrefix = "Infragistics4";

	/// <summary>
	/// The binder name has the same value as AssemblyName.
	/// </summary>
	internal const string BinderAssemblyName = "Infragistics4.Win.UltraWinDock.v14.2";
	internal const string AssemblyName = "Infragistics4.Win.UltraWinDock.v14.2";
	internal const string AssemblyProduct = "Infragistics4.Win.UltraWinDock";
	internal const string AssemblyDescriptionBase = "Infragistics UltraDockManager Component class library";
	internal const string Configuration = "Release";
	internal const string ProductTitleSuffix = "";

	#endregion Class Declarations

	/// <summary>
	/// A full assembly name with version, culture and public key token, so a type can be referred
	/// to by a string.
	/// </summary>
	public const string Design = "Infragistics4.Win.v14.2.Design, Version=14.2.20142.2034, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";
}
