// Stand-in for laszip.net's laszip_point, which cannot be had here: the LiDAR library is not on
// NuGet. The licensing runtime's LASreadItem and LASwriteItem only pass a point through their abstract read and
// write, so the point type is all they need, and it has none of the library's fields.
namespace laszip.net
{
	public class laszip_point
	{
	}
}
