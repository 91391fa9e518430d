/// <summary>
/// Base of the records of what happened (ActivityRecord).
/// </summary>
internal abstract class RecordBase
{
}
