using System;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// Kinds of process a ServiceLimit tells apart; a limit allows a set of them.
	/// </summary>
	[Flags]
	internal enum ServiceTypes
	{
		NotSet = 0,
		NotService = 1,
		NTService = 2,
		Custom = 4
	}
}
