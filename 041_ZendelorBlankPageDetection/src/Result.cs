/*
 * Carries the outcome of one detection: whether the reverse side was found, the black-pixel
 * percentage, an error code, and timing given either as a TimeSpan or as a tick count. Each
 * constructor sets the timing field it is not given to zero, so only one of the two timing fields
 * carries a value.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.BlankPageDetection
{
	[ComVisible(false)]
	public struct Result
	{
		public long TickCount;
		public bool ReverseSideDetected;
		public decimal BlackPixelPercentage;
		public ErrorCode ErrorCode;
		public TimeSpan ProcessingTime;
		/// <summary>
		/// The percentage is shown in fixed-point format, and the tick count is shown with a ms
		/// label.
		/// </summary>
		public override string ToString()
		{
			return String.Format("{0:F}", this.BlackPixelPercentage) + "% " +
				"(" + this.ReverseSideDetected+ ") ErrorCode " + this.ErrorCode + " [" + this.TickCount + " ms]";
		}
		public Result(bool detected, decimal percentage, ErrorCode code)
		{
			this.ReverseSideDetected = detected;
			this.BlackPixelPercentage = percentage;
			this.ErrorCode = code;
			this.ProcessingTime = new TimeSpan(0);
			this.TickCount = 0;
		}
		public Result(bool detected, decimal percentage, ErrorCode code, TimeSpan processingTime)
		{
			this.ReverseSideDetected = detected;
			this.BlackPixelPercentage = percentage;
			this.ErrorCode = code;
			this.ProcessingTime = processingTime;
			this.TickCount = 0;
		}
		public Result(bool detected, decimal percentage, ErrorCode code, long tickCount)
		{
			this.ReverseSideDetected = detected;
			this.BlackPixelPercentage = percentage;
			this.ErrorCode = code;
			this.ProcessingTime = new TimeSpan(0);
			this.TickCount = tickCount;
		}
	}
}
