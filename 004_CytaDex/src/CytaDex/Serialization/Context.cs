/*
 * Holds one mutable static integer, shared by all code that uses it.
 */
namespace CytaDex.Serialization
{
	public class Context
	{
		public static int version;
	}
}
