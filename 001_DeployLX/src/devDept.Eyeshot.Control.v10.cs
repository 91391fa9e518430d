/// <summary>
/// Sealed request type that only hands its options to the base constructor, with a fixed true.
/// </summary>
internal sealed class QueueWorker : RequestBase
{
	/// <summary>
	/// Every instance passes true as the second base argument; callers cannot change it.
	/// </summary>
	public QueueWorker(ServiceOptions options) : base(options, true)
	{
	}
}
