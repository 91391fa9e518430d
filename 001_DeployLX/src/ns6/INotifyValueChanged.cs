using DeployLX.Licensing.v5;

namespace ns6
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
