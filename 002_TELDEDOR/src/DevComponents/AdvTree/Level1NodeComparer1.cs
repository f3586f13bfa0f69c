using System.Collections;

namespace DevComponents.AdvTree
{
	/// <summary>
	/// Performs reverse case-insensitive comparison of two objects of same type.
	/// </summary>
	public class Level1NodeComparer1Reverse : NodeComparerReverse
	{
		/// <summary>
		/// Compares two objects and returns a value indicating whether one is less than, equal to, or greater than the other.
		/// </summary>
		public override int Compare(object x, object y)
		{
			// A non-Node x throws on the cast, and only x's level is checked. Top-level nodes stay
			// ascending by whole object even in this reverse comparer.
			if (((Node)x).Level == 0)
			{
				return CaseInsensitiveComparer.Default.Compare(x, y);
			}
			// Nodes below the top level use the reverse column comparison from the base class.
			return base.Compare (x,y);
		}

		/// <summary>
		/// Initializes a new instance of the NodeComparerReverse class.
		/// </summary>
		/// <param name="columnIndex">Column index whose text to comapre.</param>
		public Level1NodeComparer1Reverse(int columnIndex) : base(columnIndex)
		{
		}
	}

	/// <summary>
	/// Performs case-insensitive comparison of two objects of same type.
	/// </summary>
	public class Level1NodeComparer1 : NodeComparer
	{
		/// <summary>
        /// Compares two objects and returns a value indicating whether one is less than, equal to, or greater than the other.
		/// </summary>
		public override int Compare(object x, object y)
		{
			// Top-level nodes compare as whole objects without regard to case; a non-Node x throws
			// on the cast.
			if (((Node)x).Level == 0)
			{
				return CaseInsensitiveComparer.Default.Compare(x, y);
			}
			return base.Compare (x,y);
		}

		/// <summary>
        /// Initializes a new instance of the NodeComparer class.
        /// </summary>
        /// <param name="columnIndex">Column index whose text to comapre.</param>
		public Level1NodeComparer1(int columnIndex) : base(columnIndex)
		{
		}
	}
}
