namespace PrivoTra.Calendars
{
	/// <summary>
	///		Represents a method that will handle the <see cref="CalendarControl.SelectionChanged" /> event.
	/// </summary>
	public delegate void SelectionChangedEventHandler (object sender, SelectionChangedEventArgs args);

	/// <summary>
	/// 	Provides data for the <see cref="SelectionChangedEventHandler" /> delegate.
	/// </summary>
	public class SelectionChangedEventArgs : System.EventArgs
	{
	}
}
