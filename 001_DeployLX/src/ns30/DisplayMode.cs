namespace ns30
{
	/// <summary>
	/// How a limit stands for display: in force (Valid), refused, or expired.
	/// </summary>
	internal enum DisplayMode
	{
		Valid,
		Invalid,
		Expired
	}
}
