/*
 * Holds an activation limit's profiles in the order its settings list them.
 */
using System;
using System.Collections.ObjectModel;

namespace DeployLX.Licensing.v5
{
	[Serializable]
	internal sealed class ActivationProfileCollection : Collection<ActivationProfile>
	{
	}
}
