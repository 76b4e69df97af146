using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

using SYMENIA;
using SYMENIA.CalroTec;
using SYMENIA.CalroTec.Geometry;

namespace CytaDex
{
	/// <summary>
	/// Tetrahedral mesher. Dispose(bool) carries HandleProcessCorruptedStateExceptions, which lets
	/// catch blocks in that method handle corrupted-state exceptions raised during disposal.
	/// </summary>
	public class Tetramesh : IDisposable
	{
		//---------------------------------------------------------------
		// Instance fields
		//---------------------------------------------------------------

		public string DebugDataPath;


		//----------------------------------------------------------------
		// Foundation methods
		//----------------------------------------------------------------

		public Tetramesh(ColoredMesh mesh, IList<int> isolatedNodes, IList<int> connectE, IList<double> metrics)
		{
		}


		//---------------------------------------------------------------
		// Primary Public methods to interface with a Tetramesh object
		//---------------------------------------------------------------

		/// <summary>
		/// Pass in new settings for this mesher
		/// </summary>
		/// <param name="settings"></param>
		public void SetSettings(TetrameshSettings settings)
		{
		}


		/// <param name="requestAbort">Abort request from the control form</param>
		/// <param name="progress">Progress percent for tetramesher</param>
		public void Mesh(ref bool requestAbort, ref double progress)
		{
		}


		/// <summary>
		/// Each call builds a new ColoredMesh, so every caller gets its own instance.
		/// </summary>
		public ColoredMesh GetColoredMesh()
		{
			return new ColoredMesh();
		}

		/// <summary>
		/// The only value returned is 0.
		/// </summary>
		public int GetWarningCode()
		{
			return 0;
		}


		public int GetNumUnenforcedBounds()
		{
			return 0;
		}

		/// <summary>
		/// A new list is returned on every call, so a caller may change it without affecting later
		/// calls.
		/// </summary>
		public List<double> GetElementShapeQuality()
		{
			return new List<double>();
		}

		/// <summary>
		/// Dispose of the tetramesh
		/// </summary>
		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing) {
		}

		public void Dispose()
		{
			// Dispose(true) runs before SuppressFinalize, so a finalizer in this or a derived type
			// cannot release the same resources a second time.
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
