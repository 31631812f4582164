/*
 * Declares an empty public type with only a parameterless constructor.
 */
namespace Zendelor.CAT.Database
{
	public class DataSourceCollection
	{
		public DataSourceCollection()
		{
		}
	}

}
