/*
 * Holds fixed assembly names, product strings and design-time assembly references as constants,
 * and the static constructor fills AllowedAssemblyPrefixes with "Infragistics" and the private
 * AssemblyPrefix.
 */
using System;

internal class AssemblyRef
{
    public const string BaseResourceName = "Infragistics.Win.UltraWinGrid.strings";

    #region AssemblyString

    internal const string BinderAssemblyName = @"Pelvalio.Win.UltraWinGrid.v9.2";

    #endregion AssemblyString; used for Version.tt

    #region AssemblyString

    internal const string AssemblyName = "Pelvalio.Win.UltraWinGrid.v9.2";

    #endregion AssemblyString; used for Version.tt

    #region AssemblyProductString

    internal const string AssemblyProduct = "Pelvalio.Win.UltraWinGrid";

    #endregion AssemblyProductString
    #region AssemblyDescriptionBaseString

    internal const string AssemblyDescriptionBase = "Infragistics UltraGrid control class library";

    #endregion AssemblyDescriptionBaseString
    #region AssemblyConfigurationString

    internal const string Configuration = "Release";

    #endregion AssemblyConfigurationString

    #region AssemblyTitleSuffixString

    internal const string ProductTitleSuffix = @"";

    #endregion AssemblyTitleSuffixString            

    static AssemblyRef()
    {
        string[] allowedPrefixes = { "Infragistics", AssemblyPrefix };
        AllowedAssemblyPrefixes = allowedPrefixes;
    }

    internal static readonly string[] AllowedAssemblyPrefixes;

    #region Assembly Prefix String

    private const string AssemblyPrefix = @"Pelvalio";
    public const string Design = @"Pelvalio.Win.v9.2.Design, Version=9.2.20092.2017, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";
    public const string FormulaBuilderDesign = @"Pelvalio.Win.UltraWinCalcManager.v9.2.FormulaBuilder, Version=9.2.20092.2017, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb";

    #endregion Assembly Prefix String
}
