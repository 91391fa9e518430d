namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Values that report each change and can be frozen.
	/// </summary>
	internal interface INotifyValueChanged
	{
		event ChangeEventHandler ValueChanged;

		void MakeReadOnly();
	}
}
