namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Where a limit's persistent data is kept: SharedOrUser is the user's own store
	/// (PersistentStore).
	/// </summary>
	internal enum PersistentDataLocationType
	{
		SharedOrUser
	}
}
