using System;

namespace CytaDex
{
	/// <summary>
	/// Options for Mesher and Mesher2, kept with the saved model. MaxEdgeLength NaN means no
	/// length limit; MinAngle is in degrees and 0 turns angle refinement off.
	/// </summary>
	[Serializable]
	public class MesherSettings
	{
		public bool Refine = false;
		public double Tolerance = 1e-6;
		public double HullAlpha = 0.0;
		public double MinAngle = 20.0;
		public double MaxEdgeLength = double.NaN;
		public int OptimizationIterations = 0;
		public bool C1Continuous = false;
	}

	[Serializable]
	public class TetrameshSettings
	{
		public double MaxVolume = double.NaN;
		public double MinRadiusEdgeRatio = 2.0;
	}

	[Serializable]
	public class RemeshSettings
	{
		public double TargetEdgeLength = double.NaN;
		public int Iterations = 0;
	}
}
