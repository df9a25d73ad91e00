namespace PrivoTra.Calendars
{
	/// <summary>
	/// 	Represents a method that will handle the <see cref="CalendarControl.EditAppointment" /> event.
	/// </summary>
	public delegate void EditAppointmentEventHandler (object sender, EditAppointmentEventArgs args);

	/// <summary>
	/// 	Provides data for the <see cref="EditAppointmentEventHandler" /> delegate.
	/// </summary>
	public class EditAppointmentEventArgs : System.EventArgs
	{
	}
}
