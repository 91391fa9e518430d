namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Handler of a change to a collection that reports its changes.
	/// </summary>
	internal delegate void CollectionChangedHandler(object sender, App.Collections.CollectionChangedEventArgs e);
}
