using System;
using System.Collections.Generic;

namespace SYMENIA.CalroTec.Geometry
{
	/// <summary>
	/// An outer polygon and the polygons cut out of it.
	/// </summary>
	[Serializable]
	public struct PolyWithHoles2
	{
		public Poly2 poly;

		public List<Poly2> holes;

		public PolyWithHoles2(Poly2 poly, List<Poly2> holes)
		{
			this.poly = poly;
			this.holes = holes;
		}
	}
}
