namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A limit that keeps the registration (its state and fields) in the licence's XML.
	/// </summary>
	internal interface IRegistrationXml
	{
	}
}
