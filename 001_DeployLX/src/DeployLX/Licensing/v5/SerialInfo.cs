namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// How a licence's codes are written.
	/// </summary>
	internal sealed class SerialInfo
	{
		/// <summary>
		/// The 32 characters of the codes, a digit of 5 bits each: the letters without I and O and
		/// the digits without 0 and 1, so none is taken for another.
		/// </summary>
		internal const string Characters = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789";

		public string method_12() { return Characters; }
	}
}
