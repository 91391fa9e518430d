namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Handler of a value change (INotifyValueChanged.ValueChanged).
	/// </summary>
	internal delegate void ChangeEventHandler(object sender, App.Exceptions.CollectionChangeArgs e);
}
