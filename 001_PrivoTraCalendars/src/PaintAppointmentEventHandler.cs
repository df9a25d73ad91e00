namespace PrivoTra.Calendars
{
	/// <summary>
	/// 	Represents a method that will handle the <see cref="CalendarControl.PaintAppointment" /> event.
	/// </summary>
	public delegate void PaintAppointmentEventHandler (object sender, PaintAppointmentEventArgs args);
}
