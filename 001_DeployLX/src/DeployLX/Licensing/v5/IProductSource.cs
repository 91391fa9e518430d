namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// A limit that names the web page where the product is bought.
	/// </summary>
	internal interface IProductSource
	{
		string GetProductUrl();
	}
}
