/// <summary>
/// Where an activity came from (ActivityRecord).
/// </summary>
internal enum ActivitySource
{
}
