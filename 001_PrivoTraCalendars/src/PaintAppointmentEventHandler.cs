namespace PrivoTra.Calendars
{
	/// <summary>
	/// 	Represents a method that will handle the <see cref="CalendarControl.PaintAppointment" /> event.
	/// </summary>
	public delegate void PaintAppointmentEventHandler (object sender, PaintAppointmentEventArgs args);

	/// <summary>
	/// 	Provides data for the <see cref="PaintAppointmentEventHandler" /> delegate.
	/// </summary>
	public class PaintAppointmentEventArgs : System.EventArgs
	{
	}
}
