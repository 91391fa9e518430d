using System;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// One of the machines a licence may be activated on, known by its reference (e.g. "1 (Laptop)"):
	/// this machine's code for it, and the nickname the user gave the machine, kept from run to run.
	/// </summary>
	[Serializable]
	internal sealed class ActivationProfile
	{
		private readonly ActivationLimit limit;
		private readonly string reference;

		internal ActivationProfile(ActivationLimit limit, string reference)
		{
			this.limit = limit;
			this.reference = reference;
		}

		internal ActivationLimit Limit { get { return this.limit; } }

		public MachineCode method_22() { return new MachineCode(this.reference); }

		/// <summary>
		/// The machine's nickname, or null before one is given.
		/// </summary>
		public string GetNickname()
		{
			return (string)this.limit.GetPersistentData("Nickname." + this.reference, null, PersistentDataLocationType.SharedOrUser);
		}

		/// <summary>
		/// Keeps nickname as the machine's; null leaves the one kept.
		/// </summary>
		public void SetNickname(string nickname)
		{
			if (nickname != null) this.limit.SetPersistentData("Nickname." + this.reference, nickname, PersistentDataLocationType.SharedOrUser);
		}

		public override string ToString() { return this.reference; }
	}
}
