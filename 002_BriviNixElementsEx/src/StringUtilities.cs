/*
 * Null-aware, case-insensitive string equality. Two nulls are equal, a single null is not, and
 * strings of different length are rejected before the ignore-case String.Compare runs.
 */
using System;

namespace BriviNix.ElementsEx {
	public class StringUtilities {
	
		public static bool Compare(string s1, string s2) {
			if (s1 == null) {
				return (s2 == null);
			} else if (s2 == null) {
				return false;
			} else if (s1.Length != s2.Length) {
				return false;
			} else if (s1.Length == 0) {
				return true;
			} else {
				return (String.Compare(s1, s2, true) == 0);
			}
		}
	}
}
