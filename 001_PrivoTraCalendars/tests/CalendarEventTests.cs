using System;
using Xunit;

namespace PrivoTra.Calendars.Tests
{
	public class CalendarEventTests
	{
		[Fact]
		public void EachDelegateCarriesItsOwnEventArgs ()
		{
			int raised = 0;
			EditAppointmentEventHandler edit = (sender, args) => { Assert.IsType<EditAppointmentEventArgs> (args); raised++; };
			PaintAppointmentEventHandler paint = (sender, args) => { Assert.IsType<PaintAppointmentEventArgs> (args); raised++; };
			SelectionChangedEventHandler selection = (sender, args) => { Assert.IsType<SelectionChangedEventArgs> (args); raised++; };

			edit (this, new EditAppointmentEventArgs ());
			paint (this, new PaintAppointmentEventArgs ());
			selection (this, new SelectionChangedEventArgs ());

			Assert.Equal (3, raised);
			Assert.True (typeof (EventArgs).IsAssignableFrom (typeof (SelectionChangedEventArgs)));
		}
	}
}
