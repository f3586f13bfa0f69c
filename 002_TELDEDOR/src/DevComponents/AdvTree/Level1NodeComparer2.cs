using System;
using System.Collections;

namespace DevComponents.AdvTree
{
	/// <summary>
	/// Performs case-sensitive comparison of two objects of same type.
	/// </summary>
	public class Level1NodeComparer2 : IComparer
	{
		/// <summary>
		/// First sorting criteria column index
		/// </summary>
		protected int mColumnIndex1st;
        
		/// <summary>
		/// Second sorting criteria column index
		/// </summary>
		protected int mColumnIndex2nd;

		/// <summary>
		/// Compares two objects and returns a value indicating whether one is less than, equal to, or greater than the other.
		/// </summary>
		public virtual int Compare(object a,object b)
		{
			int retval;
			// Both arguments must be Node; a non-Node gives null here and n1.Level throws.
			Node n1 = a as Node;
			Node n2 = b as Node;
            
			// Only the first node's level picks the branch, so both nodes are expected to be on
			// the same level.
			if (n1.Level==0)
			{
				// Top-level nodes are compared as whole objects, not by cell text.
				retval=CaseInsensitiveComparer.Default.Compare(a, b);
			}
			else
			{
				// String.Compare is case-sensitive and uses the current culture. Both column
				// indexes must be valid for every node's Cells.
				retval=String.Compare(n1.Cells[mColumnIndex1st].Text,n2.Cells[mColumnIndex1st].Text);
				// The second column is only a tie-breaker, and it is skipped when it is the same
				// column as the first.
				if(retval==0 && mColumnIndex1st!=mColumnIndex2nd)
				{
					retval=String.Compare(n1.Cells[mColumnIndex2nd].Text,n2.Cells[mColumnIndex2nd].Text);
				}
			}
			return retval;
		}

		/// <summary>
		/// Initializes a new instance of the NodeComparer class.
		/// </summary>
		/// <param name="columnIndex1st">Column index whose text to comapre.</param>
		/// <param name="columnIndex2nd">Column index whose text to comapre if one from first column was evaluated equal.</param>
		public Level1NodeComparer2(int columnIndex1st,int columnIndex2nd)
		{
			mColumnIndex1st=columnIndex1st;
			mColumnIndex2nd=columnIndex2nd;
		}
	}

	/// <summary>
	/// Performs reverse case-sensitive comparison of two objects of same type.
	/// </summary>
	public class Level1NodeComparer2Reverse : Level1NodeComparer2
	{
		/// <summary>
		/// Compares two objects and returns a value indicating whether one is less than, equal to, or greater than the other.
		/// </summary>
		public override int Compare(object a,object b)
		{
			int retval;
			Node n1 = a as Node;
			Node n2 = b as Node;
            
			if (n1.Level==0)
			{
				retval=CaseInsensitiveComparer.Default.Compare(a, b);
			}
			else
			{
				// The arguments are swapped, so both columns sort in reverse.
				retval=String.Compare(n2.Cells[mColumnIndex1st].Text,n1.Cells[mColumnIndex1st].Text);
				if(retval==0 && mColumnIndex1st!=mColumnIndex2nd)
				{
					retval=String.Compare(n2.Cells[mColumnIndex2nd].Text,n1.Cells[mColumnIndex2nd].Text);
				}
			}
			return retval;
		}

		/// <summary>
		/// Initializes a new instance of the NodeComparer class.
		/// </summary>
		/// <param name="columnIndex1st">Column index whose text to comapre.</param>
		/// <param name="columnIndex2nd">Column index whose text to comapre if one from first column was evaluated equal.</param>
		public Level1NodeComparer2Reverse(int columnIndex1st,int columnIndex2nd) : base(columnIndex1st,columnIndex2nd)
		{
		}
	}
}
