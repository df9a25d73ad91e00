/*
 * Checks BaseCollection's insertion order, its null results for out-of-range indexes, the firing
 * order of its removal and clear events relative to Count, and that Owner survives Clear.
 */
using System.Collections.Generic;
using System.ComponentModel;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BriviNix.ElementsEx.Tests
{
	public class BaseCollectionTests
	{
		[Fact]
		public void ChangesRaiseTheirEventsAndKeepTheOwner()
		{
			object owner = new object();
			BaseCollection list = new BaseCollection(owner);
			List<string> events = new List<string>();
			// Each handler records Count at the moment it fires, which shows whether it runs
			// before or after the change.
			list.OnRemoving += (s, e) => events.Add("removing " + e.Element + " " + list.Count);
			list.OnRemoved += (s, e) => events.Add("removed " + e.Element + " " + list.Count);
			list.OnClearing += (s, e) => events.Add("clearing " + list.Count);
			list.OnCleared += (s, e) => events.Add("cleared " + list.Count);

			list.AddRange(new object[] { "a", "c" });
			list.Insert(1, "b");
			Assert.Equal(new object[] { "a", "b", "c" }, new List<object>(EnumerateAll(list)).ToArray());
			Assert.Equal(2, list.IndexOf("c"));
			// Out-of-range reads in either direction return null instead of throwing.
			Assert.Null(list[-1]);
			Assert.Null(list[3]);

			list.RemoveAt(0);
			list.Remove("c");
			list.Clear();
			// Removing events see the old count and removed events the new one; RemoveAt reports
			// the element it took out, here a.
			Assert.Equal(new[] { "removing a 3", "removed a 2", "removing c 2", "removed c 1", "clearing 1", "cleared 0" }, events.ToArray());
			Assert.Same(owner, list.Owner);
			Assert.Null(list[0]);
		}

		private static IEnumerable<object> EnumerateAll(BaseCollection list)
		{
			foreach (object o in list)
				yield return o;
		}
	}
}
