using System;
using System.Collections.Generic;

namespace SYMENIA.CalroTec.Geometry
{
	/// <summary>
	/// An open line through the points in order.
	/// </summary>
	[Serializable]
	public class Polyline2 : Points2, IPolyline2
	{
		public Polyline2(IEnumerable<Vec2> other)
			: base(other)
		{
		}

		public Polyline2(Polyline2 other)
			: base(other)
		{
		}

		public Polyline2(int capacity)
			: base(capacity)
		{
		}

		public Polyline2()
		{
		}

		public double Length()
		{
			return Module1.PathLength2(this);
		}

		/// <summary>
		/// Points every interval along the line, starting with the first vertex; with
		/// includeExistingPoints the vertices passed are kept too.
		/// </summary>
		public List<Vec2> IntervalPoints(double interval, bool includeExistingPoints)
		{
			return Module1.SampleAlongPolyline2(this, interval, 0, includeExistingPoints);
		}

		/// <summary>
		/// The Y of the line straight above or below x, from the first segment that spans x; NaN
		/// where no segment does.
		/// </summary>
		public double ProjectVertical(double x)
		{
			for (int i = 0; i < P.Length - 1; i++)
			{
				Vec2 a = P[i];
				Vec2 b = P[i + 1];
				if (x < Math.Min(a.X, b.X) || x > Math.Max(a.X, b.X))
				{
					continue;
				}
				if (a.X == b.X)
				{
					return Math.Max(a.Y, b.Y);
				}
				return a.Y + (x - a.X) * (b.Y - a.Y) / (b.X - a.X);
			}
			return double.NaN;
		}

		/// <summary>
		/// The line cut in pieces where it reaches each of xs, walking from the first point; a
		/// piece ends and the next begins at the cut point. xs the line does not reach cut nothing.
		/// </summary>
		public List<Polyline2> SplitAtXs(IList<double> xs)
		{
			var pieces = new List<Polyline2>();
			var current = new List<Vec2>();
			if (P.Length == 0)
			{
				return pieces;
			}
			current.Add(P[0]);
			for (int i = 0; i < P.Length - 1; i++)
			{
				Vec2 a = P[i];
				Vec2 b = P[i + 1];
				var cuts = new List<double>();
				foreach (double x in xs)
				{
					if (a.X != b.X && x > Math.Min(a.X, b.X) && x < Math.Max(a.X, b.X))
					{
						cuts.Add((x - a.X) / (b.X - a.X));
					}
				}
				cuts.Sort();
				foreach (double f in cuts)
				{
					Vec2 cut = a + (b - a) * f;
					current.Add(cut);
					pieces.Add(new Polyline2(current));
					current = new List<Vec2> { cut };
				}
				current.Add(b);
			}
			pieces.Add(new Polyline2(current));
			return pieces;
		}

		/// <summary>
		/// Returns this instance, not a copy.
		/// </summary>
		public virtual Polyline2 GetPolyline()
		{
			return this;
		}
	}
}
