/*
 * Abstract base whose subclasses implement read for a given laszip_point.
 */
namespace laszip.net
{
	public abstract class LASreadItem
	{
		protected LASreadItem()
		{
		}

		public abstract void read(laszip_point item);
	}
}
