using System;
using System.Web.UI.WebControls;

namespace CustomControls.TemplatedControls
{
	/// <summary>
	/// Event data of TemplatedListCommandEventHandler: the original command name and argument.
	/// </summary>
	public sealed class TemplatedListCommandEventArgs : CommandEventArgs
	{
		public TemplatedListCommandEventArgs(CommandEventArgs originalArgs) : base(originalArgs)
		{
		}
	}

	/// <summary>
	/// Event data of TemplatedListItemEventHandler.
	/// </summary>
	public sealed class TemplatedListItemEventArgs : EventArgs
	{
	}
}
