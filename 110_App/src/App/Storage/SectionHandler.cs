/*
 * Event-style delegate that takes a sender object and ChangeEventArgs.
 */
namespace App.Storage
{
	public delegate void SectionHandler(object p0, ChangeEventArgs p1);
}
