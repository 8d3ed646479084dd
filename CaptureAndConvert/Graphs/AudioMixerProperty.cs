/*
 * Holds one adjustable mixer setting as a plain mutable record of range, step, default and current
 * value, each behind a get/set property that does no validation or clamping.
 */
using System;

namespace CaptureAndConvert.Graphs
{
	public class AudioMixerProperty
	{
		double minVal;
		double maxVal;
		double steppingDelta;
		double defaultVal;
		
		double currentVal;
		
		public AudioMixerProperty()
		{
			MinVal = -20;
			MaxVal = 20;
			// 0.1f is a float literal widened to double, so the stored step is about 0.100000001,
			// not exactly 0.1.
			SteppingDelta = 0.1f;
			DefaultVal = 0;
			CurrentVal = -200000;
		}
		public double MinVal
		{
			get { return minVal; }
			set { minVal = value; }
		}
		public double MaxVal
		{
			get { return maxVal; }
			set { maxVal = value; }
		}
		public double SteppingDelta
		{
			get { return steppingDelta; }
			set { steppingDelta = value; }
		}
		public double DefaultVal
		{
			get { return defaultVal; }
			set { defaultVal = value; }
		}
		public double CurrentVal
		{
			get { return currentVal; }
			set { currentVal = value; }
		}
		public void Dispose()
		{
			GC.SuppressFinalize(this);
		}
	}
}
