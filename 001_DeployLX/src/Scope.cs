/// <summary>
/// The scope a cursor is in.
/// </summary>
internal class Scope
{
}
