/*
 * Presents a list of rectangles as a single bound whose edges depend on the owner's cursor. Each
 * edge getter returns that edge of the first rectangle containing the cursor, or 0 if none does.
 * Width and Height follow from those edges, and setting Bottom changes only the last rectangle.
 */
using System;
using System.Collections;
using System.Drawing;


namespace RTE.Converters.LayoutSystem
{
	#region TowerBound

	internal class TowerBound : IBound
	{
		ArrayList Bounds;
		LayoutArea Owner;

		public TowerBound(LayoutArea owner, ArrayList bounds)
		{
			// At least one bound is required because the Bottom setter indexes the last element.
			if (bounds == null || bounds.Count == 0)
			{
				throw new ArgumentException("bounds can't be null or empty");
			}

			Bounds = bounds;
			Owner = owner;
		}

		public PointF CurrentPos
		{
			get
			{
				return Owner.Cursor;
			}
		}
	
		public float Left
		{
			get
			{
				foreach (object o in Bounds)
				{
					Bound bound = (Bound) o;
					if (bound.Contains(CurrentPos))
					{
						return bound.Left;
					}
				}

				return 0;
			}
		}
		
		public float Right
		{
			get
			{
                foreach (object o in Bounds)
				{
                    Bound bound = (Bound) o;
					if (bound.Contains(CurrentPos))
					{
						return bound.Right;
					}
				}

				return 0;
			}
		}

		public float Top
		{
			get
			{
                foreach (object o in Bounds)
				{
                    Bound bound = (Bound) o;
					if (bound.Contains(CurrentPos))
					{
						return bound.Top;
					}
				}

				return 0;
			}
		}

		public float Bottom
		{
			get
			{
				foreach (object o in Bounds)
				{
                    Bound bound = (Bound) o;
					if (bound.Contains(CurrentPos))
					{
						return bound.Bottom;
					}
				}

				return 0;
			}
            set
			{
                ((Bound) Bounds[Bounds.Count - 1]).Bottom = value;
			}
		}

		public float Width
		{
			get
			{
				// When the cursor lies outside every rectangle, both edges are 0, so Width is 0.
				return Right - Left;
			}
		}

		public float Height
		{
			get
			{
				return Bottom - Top;
			}
		}
	}

	#endregion	
}
