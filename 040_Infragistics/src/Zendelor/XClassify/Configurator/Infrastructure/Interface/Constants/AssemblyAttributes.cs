namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Constants
{
	/// <summary>
	/// Constants of the Solution Designer Assembly
	/// </summary>
	public class AssemblyAttributes
	{
    /// <summary>
    /// The short name of the product.
    /// </summary>
    public const string ProductName = "SolutionDesigner";

    /// <summary>
    /// The full name of the product.
    /// </summary>
    public const string ProductFullName = "Jalnevo Solution Designer";

    /// <summary>
    /// The name of the company.
    /// </summary>
    public const string CompanyName = "Example Vendor AG";
    
    /// <summary>
    /// The copyright notice.
    /// </summary>
    public const string Copyright = "Copyright (C) Zendelor AG, Example Vendor AG 2006";

    /// <summary>
    /// The default title for common message boxes.
    /// </summary>
    public const string DefaultMsgBoxTitle = "Solution Designer";



	}
}
