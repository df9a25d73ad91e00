using System;

namespace PrivoTra.Calendars.Example
{
	/// <summary>
	/// 	Subscribes a handler of each calendar delegate type and raises it.
	/// </summary>
	class Program
	{
		static event EditAppointmentEventHandler EditAppointment;
		static event PaintAppointmentEventHandler PaintAppointment;
		static event SelectionChangedEventHandler SelectionChanged;

		static void Main ()
		{
			EditAppointment += delegate (object sender, EditAppointmentEventArgs args) { Console.WriteLine ("EditAppointment handler ran"); };
			PaintAppointment += delegate (object sender, PaintAppointmentEventArgs args) { Console.WriteLine ("PaintAppointment handler ran"); };
			SelectionChanged += delegate (object sender, SelectionChangedEventArgs args) { Console.WriteLine ("SelectionChanged handler ran"); };

			EditAppointment (null, new EditAppointmentEventArgs ());
			PaintAppointment (null, new PaintAppointmentEventArgs ());
			SelectionChanged (null, new SelectionChangedEventArgs ());
		}
	}
}
