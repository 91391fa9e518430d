/*
 * Abstract base whose subclasses write a laszip_point and return a bool.
 */
namespace laszip.net
{
	public abstract class LASwriteItem
	{
		protected LASwriteItem()
		{
		}

		public abstract bool write(laszip_point item);
	}
}
