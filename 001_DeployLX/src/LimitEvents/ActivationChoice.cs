using System;

namespace LimitEvents
{
	/// <summary>
	/// The choice a wizard page closes with. Success (Next) goes on; const_2 declines; Retry
	/// (Revalidate) ends the wizard so the licence is validated again; const_6 is a close by the
	/// user; const_3 goes back without the page's task done. The flag const_7 keeps the page below
	/// from being shown again.
	/// </summary>
	[Flags]
	internal enum ActivationChoice
	{
		Success = 1,
		const_2 = 2,
		Retry = 3,
		const_6 = 4,
		const_3 = 8,
		const_7 = 0x100,
		const_1 = Success,
		Next = Success,
		const_5 = Retry,
		Revalidate = Retry
	}
}
