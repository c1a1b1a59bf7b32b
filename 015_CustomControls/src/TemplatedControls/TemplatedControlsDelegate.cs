/*
 * Declares four delegate signatures, each taking a sender or source object plus one of the
 * templated control or templated list command and item event argument types.
 */
namespace CustomControls.TemplatedControls
{
	public delegate void TemplatedControlCommandEventHandler(object source, TemplatedControlCommandEventArgs e);
	public delegate void TemplatedControlItemEventHandler(object sender, TemplatedControlItemEventArgs e);
	public delegate void TemplatedListCommandEventHandler(object source, TemplatedListCommandEventArgs e);
	public delegate void TemplatedListItemEventHandler(object sender, TemplatedListItemEventArgs e);
} // end TemplatedControls
