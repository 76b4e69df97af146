/*
 * Presents a disposable quad mesher over a ColoredMesh with isolated nodes and metrics; nothing
 * passed to the constructor or to Mesh is kept, so results do not depend on those inputs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

using SYMENIA;
using SYMENIA.CalroTec;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
	public class Quadmesh : IDisposable
	{
		//---------------------------------------------------------------
		// Instance fields
		//---------------------------------------------------------------

		public string DebugDataPath;

		//----------------------------------------------------------------
		// Foundation methods
		//----------------------------------------------------------------

		public Quadmesh(ColoredMesh mesh, IList<int> isolatedNodes, IList<double> metrics)
		{
		}


		//---------------------------------------------------------------
		// Primary Public methods to interface with a Quadmesh object
		//---------------------------------------------------------------


		/// <param name="requestAbort">Abort request from the control form</param>
		/// <param name="progress">Progress percent for the mesher</param>
		public void Mesh(ref bool requestAbort, ref double progress, double target_metric)
		{
		}


		public ColoredMesh GetColoredMesh()
		{
			// A fresh, empty ColoredMesh is built on each call, so callers never share an
			// instance.
			return new ColoredMesh();
		}

		public int GetWarningCode()
		{
			// Always 0, whether or not Mesh has run.
			return 0;
		}


		/// <summary>
		/// The disposing flag is not read, and no resources are held.
		/// </summary>
		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing) {
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
