namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Which of the wizard's fonts a ThemeLabel takes when the theme is applied.
	/// </summary>
	internal enum ThemeFont
	{
		Normal,
		Bold,
		Medium,
		Title,
		Header,
		Field
	}
}
