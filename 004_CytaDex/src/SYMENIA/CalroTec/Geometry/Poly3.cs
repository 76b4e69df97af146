/*
 * A Points3 collection that is also an IPolygon3. Its constructors pass straight to the base
 * class, and GetPoly returns the instance itself.
 */
using CytaDex.Serialization;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;

namespace SYMENIA.CalroTec.Geometry
{
	[Serializable]
	[DefaultMember("Item")]
	public class Poly3 : Points3, IPolygon3
	{
		public Poly3(ICollection<Vec3> other)
			: base(other)
		{
		}

		public Poly3(Poly3 other)
			: base(other)
		{
		}

		public Poly3(int capacity)
			: base(capacity)
		{
		}

		public Poly3()
		{
		}

		public virtual Poly3 GetPoly()
		{
			return this;
		}
	}
}
