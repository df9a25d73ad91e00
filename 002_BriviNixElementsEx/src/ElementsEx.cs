namespace BriviNix.ElementsEx
{
	public class ElementsEx
	{

		/// <summary>
		/// Const values are copied into calling assemblies when those assemblies are compiled.
		/// </summary>
		public const string ProductName	 = "Elements(Ex)";
		public const string CompanyName	 = "BriviNix";

		public ElementsEx()
		{
		}
	}
}
