/// <summary>
/// A stretch a cursor can be placed on; GetStartPosition() is the position it starts at.
/// </summary>
internal abstract class Segment
{
	public abstract int GetStartPosition();
}
