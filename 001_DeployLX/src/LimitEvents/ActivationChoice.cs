using System;

namespace LimitEvents
{
	/// <summary>
	/// The choice a wizard page closes with. Success (Next) goes on; const_2 declines; Retry
	/// (Revalidate) ends the wizard so the licence is validated again; const_6 is a close by the
	/// user. The flag DontShowAgain keeps the page below from being shown again. A page opened over
	/// another closes with Success (Activated, CloseWithSuccess) when its task is done, with Failure
	/// when it fails the whole wizard, and with GoBack (GoToFirstPanel, Cancel) to return to the
	/// page below; CloseWithSuccessAndClearData also keeps that page from showing again.
	/// </summary>
	[Flags]
	internal enum ActivationChoice
	{
		Success = 1,
		const_2 = 2,
		Retry = 3,
		const_6 = 4,
		GoBack = 8,
		DontShowAgain = 0x100,
		Failure = const_2,
		Activated = Success,
		CloseWithSuccess = Success,
		CloseWithSuccessAndClearData = Success | DontShowAgain,
		GoToFirstPanel = GoBack,
		Cancel = GoBack,
		const_1 = Success,
		Next = Success,
		const_5 = Retry,
		Revalidate = Retry
	}
}
