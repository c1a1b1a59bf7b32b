using System;

namespace CustomControls.TemplatedControls
{
	/// <summary>
	/// Event data of TemplatedListCommandEventHandler.
	/// </summary>
	public sealed class TemplatedListCommandEventArgs : EventArgs
	{
	}

	/// <summary>
	/// Event data of TemplatedListItemEventHandler.
	/// </summary>
	public sealed class TemplatedListItemEventArgs : EventArgs
	{
	}
}
