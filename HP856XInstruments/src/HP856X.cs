using System;
using System.Globalization;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Plugin;
using Plugin.Driver;
using static Plugin.Logging;

namespace HP856X.Instruments
{
	public class HP856X : InstDriver, ISpectrumAnalyzer
	{
		private SaParameter InstParams;
		public const double KHz = 1000.0;
		public const double MHz = 1000000.0;
		public const double GHz = 1E+09;
		public const double ms = 0.001;
		private readonly long[] RbwItemsHzValue;
		private readonly long[] VbwItemsHzValue;
		private readonly SaParameter.DetectorType[] DetectorItemsValue;
		private readonly string[] PreampItemsValue;
		private readonly string[] ModelNameArray;
		private int SweepCount;
		public bool DcCoupl
		{
			get
			{
				return false;
			}
		}
		public string[] DefParam
		{
			get
			{
				return null;
			}
		}
		public bool IsAbort
		{
			get;
			set;
		}
		public bool LiveMode
		{
			get
			{
				return base.LiveMode;
			}
		}
		public string ModelName
		{
			get
			{
				return base.ModelName;
			}
		}
		public string VisaResource
		{
			get
			{
				return VisaResourceStr;
			}
		}
		public int ModelCount
		{
			get
			{
				return ModelNameArray.Length;
			}
		}
		public string this[int index]
		{
			get
			{
			string result = "";
			// Out-of-range indexes return an empty string instead of throwing.
			if (index >= 0 & index < ModelNameArray.Length)
			{
				result = ModelNameArray[index];
			}
			return result;
			}
		}
		public long[] RbwItemsHz
		{
			get
			{
				return RbwItemsHzValue;
			}
		}
		public long[] VbwItemsHz
		{
			get
			{
				return VbwItemsHzValue;
			}
		}
		public SaParameter.DetectorType[] DetectorItems
		{
			get
			{
				return DetectorItemsValue;
			}
		}
		public string[] PreampItems
		{
			get
			{
				return PreampItemsValue;
			}
		}
		public HP856X()
		{
			InstParams = new SaParameter();
			this.RbwItemsHzValue = new long[]
			{
				1000L,
				3000L,
				10000L,
				30000L,
				100000L,
				300000L,
				1000000L,
				3000000L
			};
			this.VbwItemsHzValue = new long[]
			{
				10L,
				30L,
				100L,
				300L,
				1000L,
				3000L,
				10000L,
				30000L,
				100000L,
				300000L,
				1000000L,
				3000000L
			};
			this.DetectorItemsValue = new SaParameter.DetectorType[]
			{
				SaParameter.DetectorType.AutoPeak,
				SaParameter.DetectorType.PosPeak,
				SaParameter.DetectorType.NegPeak,
				SaParameter.DetectorType.Sample
			};
			this.PreampItemsValue = new string[]
			{
				""
			};
			this.ModelNameArray = new string[]
			{
				"HP 8563A"
			};
		}
		public int Open(string Model, string VisaResource, bool Live, Level Log)
		{
			base.ModelName = Model;
			base.LiveMode = Live;
			LogLevel = Log;
			return base.Open(VisaResource);
		}
		public int Close()
		{
			return base.Close();
		}
		public int GoToLocal()
		{
			return base.GoToLocal();
		}
		public int Initialize()
		{
			int num = 0;
			string text = "";
			if (num == 0)
			{
				num = Write("ERR?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				num = Write("IP");
			}
			return num;
		}
		public int SetDefaults(ref SaParameter Param)
		{
			return 0;
		}
		public int SetDefaults()
		{
			SetDefaults(ref InstParams);
			return 0;
		}
		public int Setup(SaParameter Param)
		{
			string text = "";
			int num = 0;
			// Parameters are cached before any write. Later calls such as SetTraceMode (VAVG
			// count) and GetTrace (reference level, points) read from this copy.
			InstParams.CopyFrom(Param);
			if (num == 0)
			{
				// The error query and its read come first, presumably so a queued error reply does
				// not get mixed up with later responses. Initialize does the same before IP.
				num = Write("ERR?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				num = Write("LG 10DB");
			}
			if (num == 0)
			{
				num = SetLevelUnit(Param.YaxisUnit);
			}
			if (num == 0)
			{
				num = SetStartFrequency(Param.FreqStartHz);
			}
			if (num == 0)
			{
				num = SetStopFrequency(Param.FreqStopHz);
			}
			// Attenuation is put in auto before the offset and reference level are written, then
			// set to the requested value afterwards. The requested reference level is therefore
			// applied without a fixed attenuation constraining it.
			if (num == 0)
			{
				num = SetAttenuator(0.0, true);
			}
			if (num == 0)
			{
				num = SetReferenceLevelOffset(Param.ReferenceLevelOffset);
			}
			if (num == 0)
			{
				num = SetReferenceLevel(Param.ReferenceLevel, Param.YaxisUnit);
			}
			if (num == 0)
			{
				num = SetAttenuator(Param.AttDb, Param.AttAuto);
			}
			if (num == 0)
			{
				num = SetRbw(Param.RbwHz, Param.RbwAuto);
			}
			if (num == 0)
			{
				num = SetVbw(Param.VbwHz, Param.VbwAuto);
			}
			// Sweep times below 50 ms are raised to 0.05 s. This writes back into the caller's
			// Param object, but InstParams was copied before and keeps the original value.
			if (Param.SweepTimeS < 0.05)
			{
				Param.SweepTimeS = 0.05;
			}
			if (num == 0)
			{
				num = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto);
			}
			// ClearWrite is written first, ignoring its status, so the requested mode starts from
			// a cleared trace.
			if (num == 0)
			{
				SetTraceMode(SaParameter.TraceModeType.ClearWrite);
			}
			if (num == 0)
			{
				num = SetTraceMode(Param.TraceMode);
			}
			if (num == 0)
			{
				num = SetDetector(Param.Detector);
			}
			return num;
		}
		public int ReadParams(ref SaParameter Param)
		{
			int result = 0;
			string unit = Param.YaxisUnit;
			GetLevelUnit(ref unit);
			Param.YaxisUnit = unit;
			double value = Param.FreqStartHz;
			GetStartFrequency(ref value);
			// Rounding into a checked integer throws OverflowException when the reply is out of
			// range, instead of wrapping.
			Param.FreqStartHz = checked((long)Math.Round(value));
			value = Param.FreqStopHz;
			GetStopFrequency(ref value);
			Param.FreqStopHz = checked((long)Math.Round(value));
			value = Param.ReferenceLevelOffset;
			GetReferenceLevelOffset(ref value);
			Param.ReferenceLevelOffset = value;
			value = Param.ReferenceLevel;
			GetReferenceLevel(ref value);
			Param.ReferenceLevel = value;
			value = Param.AttDb;
			GetAttenuator(ref value);
			Param.AttDb = checked((int)Math.Round(value));
			value = Param.RbwHz;
			GetRbw(ref value);
			Param.RbwHz = checked((int)Math.Round(value));
			value = Param.VbwHz;
			GetVbw(ref value);
			Param.VbwHz = checked((int)Math.Round(value));
			value = Param.SweepTimeS;
			GetSweepTime(ref value);
			Param.SweepTimeS = value;
			SaParameter.DetectorType detector = Param.Detector;
			GetDetector(ref detector);
			Param.Detector = detector;
			// SweepCount is clamped to 1..999, and forced to 1 in ClearWrite where repeats add
			// nothing.
			if (Param.SweepCount < 1)
			{
				Param.SweepCount = 1;
			}
			if (Param.SweepCount > 999)
			{
				Param.SweepCount = 999;
			}
			if (Param.TraceMode == SaParameter.TraceModeType.ClearWrite)
			{
				Param.SweepCount = 1;
			}
			string preAmp = Param.PreAmp;
			GetInternalPreAmp(ref preAmp);
			Param.PreAmp = preAmp;
			int tracePoints = Param.TracePoints;
			GetSweepPoints(ref tracePoints);
			Param.TracePoints = tracePoints;
			// With zero span, RBW and sweep time are reported as manual.
			if (Param.FreqStartHz == Param.FreqStopHz)
			{
				Param.RbwAuto = false;
				Param.SweepTimeAuto = false;
			}
			// The cache is refreshed from the read-back values, so GetTrace and CheckSweepComplete
			// use what the instrument reports.
			InstParams.CopyFrom(Param);
			return result;
		}
		public int Sweep(SaParameter.TraceModeType Mode = SaParameter.TraceModeType.ClearWrite, int SweepCount = 1)
		{
			int num = 0;
			// The completed-sweep counter resets on every Sweep call. CheckSweepComplete compares
			// against it.
			this.SweepCount = 0;
			switch (Mode)
			{
			// Trace is cleared and then re-armed in max hold, so accumulation starts fresh. The
			// detector is then rewritten from the stored parameters.
			case SaParameter.TraceModeType.AverageHold:
				if (num == 0)
				{
					num = Write("CLRW TRA");
				}
				if (num == 0)
				{
					num = Write("MXMH TRA");
				}
				if (num == 0)
				{
					num = SetDetector(InstParams.Detector);
				}
				break;
			}
			if (num == 0)
			{
				num = StartSingleSweep();
			}
			return num;
		}
		public int CheckSweepComplete(ref bool Complete)
		{
			bool flag = false;
			// CheckOpc returns its status boxed as object, so it is converted back to an int here.
			int num = Conversions.ToInteger(CheckOpc(ref flag));
			// In SingleSweep mode averaging runs inside the instrument (VAVG), so a single sweep
			// completes the job. Otherwise the driver repeats sweeps SweepCount times.
			int num2 = InstParams.SweepCount;
			if (InstParams.TraceMode == SaParameter.TraceModeType.SingleSweep)
			{
				num2 = 1;
			}
			Complete = false;
			// Each completion bumps the local count. Until it reaches the target, the next single
			// sweep is triggered from here, so the caller must keep polling this method to advance
			// multi-sweep runs.
			if (flag)
			{
				SweepCount = checked(SweepCount + 1);
				if (SweepCount >= num2)
				{
					Complete = true;
				}
				else if (num == 0)
				{
					num = StartSingleSweep();
				}
			}
			return num;
		}
		public int GetTrace(ref double[] Trace, double Offset = 0.0, int traceNum = 1)
		{
			int num = 0;
			if (num == 0)
			{
				// Binary trace format must be selected before TRA? is sent, or the two-byte
				// decoding below would read text.
				num = Write("TDF B");
			}
			if (num == 0)
			{
				num = Write("TRA?");
			}
			// The buffer is sized for two bytes per point, with TracePoints taken from the last
			// ReadParams. GetSweepPoints always reports 601, so 1202 bytes are expected. If
			// TracePoints is still zero, the trace comes back empty.
			byte[] array = new byte[checked(InstParams.TracePoints * 2)];
			if (num == 0)
			{
				num = Read(ref array, 0);
			}
			int num2 = checked(InstParams.TracePoints - 1);
			Trace = new double[checked(num2 + 1)];
			// This dB-per-division factor must match the "LG 10DB" scale written in Setup.
			// Changing one without the other skews every level.
			double num3 = 10.0;
			for (int i = 0; i <= num2; i = checked(i + 1))
			{
				// Each point arrives as two bytes, high byte first. Example: bytes 0x02,0x58 give
				// 2*256+88 = 600.
				int num4 = checked((int)array[i * 2] * 256 + (int)array[i * 2 + 1]);
				// Scaling assumes 10 dB per division with 600 counts at the reference level, so 60
				// counts equal one division. Example: 600 gives RL+0, 540 gives RL-10, and 0 gives
				// RL-100 dB.
				Trace[i] = Offset + InstParams.ReferenceLevel + num3 * ((double)num4 / 60.0 - 10.0);
			}
			return num;
		}
		public int Alignment(bool State)
		{
			return 0;
		}
		public int SetContinuousSweep()
		{
			return ContinuousSweep();
		}
		public int SetSingleSweep()
		{
			return SingleSweep();
		}
		public int Send(string Sd)
		{
			return 0;
		}
		public int SendRecive(string Sd, ref string Rd)
		{
			return 0;
		}
		public int QueryError(string ErrMsg)
		{
			int result = 0;
			int num = Write("ERR?");
			if (num == 0)
			{
				num = Read(ref ErrMsg, 256);
			}
			if (num == 0)
			{
				// The leading field before the first comma is parsed as the error number.
				// Conversions.ToInteger throws when that field is not numeric.
				result = Conversions.ToInteger(ErrMsg.Split(new char[]
				{
					','
				})[0]);
			}
			return result;
		}
		public int MultiFunction(string func, ref object obj1, ref object obj2)
		{
			int num = 0;
			// For UpdateDuringSweepMode with a bool argument, false is always reported.
			if (Operators.CompareString(func, "UpdateDuringSweepMode", false) == 0 && obj1.GetType() == typeof(bool))
			{
				obj1 = false;
			}
			return num;
		}
		private int StartSingleSweep()
		{
			int num = 0;
			bool flag = false;
			// The status is queried once before SNGLS and the result is discarded. This read-back
			// of STB? happens ahead of the new sweep, so a stale done bit does not end the next
			// poll early.
			CheckOpc(ref flag);
			if (num == 0)
			{
				num = Write("SNGLS");
			}
			return num;
		}
		private object CheckOpc(ref bool Complete)
		{
			int num = 0;
			string text = "";
			int num2 = 0;
			Complete = false;
			if (LiveMode)
			{
				if (num == 0)
				{
					num = Write("STB?");
				}
				if (num == 0)
				{
					num = Read(ref text, 0);
				}
				if (num == 0)
				{
					num2 = Conversions.ToInteger(text);
				}
				// Bit value 4 of the status byte is taken as sweep-done. Outside live mode
				// completion is reported at once, so the sweep logic can run without hardware.
				if ((num2 & 4) != 0)
				{
					Complete = true;
				}
			}
			else
			{
				Complete = true;
			}
			return num;
		}
		private int SetStartFrequency(double freqHz)
		{
			int num = 0;
			string text = string.Format("FA {0}HZ", freqHz);
			if (num == 0)
			{
				num = Write(text);
			}
			return num;
		}
		private int GetStartFrequency(ref double freqHz)
		{
			int num = 0;
			string text = "";
			if (num == 0)
			{
				num = Write("FA?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				freqHz = Conversion.Val(text);
			}
			return num;
		}
		private int SetStopFrequency(double freqHz)
		{
			int num = 0;
			string text = string.Format("FB {0}HZ", freqHz);
			if (num == 0)
			{
				num = Write(text);
			}
			return num;
		}
		private int GetStopFrequency(ref double freqHz)
		{
			int num = 0;
			string text = "";
			if (num == 0)
			{
				num = Write("FB?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				freqHz = Conversion.Val(text);
			}
			return num;
		}
		private int SetRbw(double rbwHz, bool auto)
		{
			int num = 0;
			if (auto)
			{
				if (num == 0)
				{
					num = Write("RB AUTO");
				}
			}
			else
			{
				string text = string.Format("RB {0}HZ", rbwHz);
				if (num == 0)
				{
					num = Write(text);
				}
			}
			return num;
		}
		private int GetRbw(ref double rbwHz)
		{
			int num = 0;
			string text = "";
			rbwHz = 0.0;
			if (num == 0)
			{
				num = Write("RB?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				rbwHz = Conversion.Val(text);
			}
			return num;
		}
		private int SetVbw(double vbwHz, bool auto)
		{
			int num = 0;
			if (auto)
			{
				if (num == 0)
				{
					num = Write("VB AUTO");
				}
			}
			else
			{
				string text = string.Format("VB {0}HZ", vbwHz);
				if (num == 0)
				{
					num = Write(text);
				}
			}
			return num;
		}
		private int GetVbw(ref double vbwHz)
		{
			int num = 0;
			string text = "";
			vbwHz = 0.0;
			if (num == 0)
			{
				num = Write("VB?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				vbwHz = Conversion.Val(text);
			}
			return num;
		}
		private int SetSweepPoints(int points)
		{
			return 0;
		}
		private int GetSweepPoints(ref int points)
		{
			int result = 0;
			// The trace length is fixed at 601 points, whatever is requested.
			points = 601;
			return result;
		}
		private int SetSweepTime(double timeSec, bool auto)
		{
			int num = 0;
			if (auto)
			{
				if (num == 0)
				{
					num = Write("ST AUTO");
				}
			}
			else
			{
				string text = string.Format(CultureInfo.InvariantCulture, "ST {0}S", timeSec);
				if (num == 0)
				{
					num = Write(text);
				}
			}
			return num;
		}
		private int GetSweepTime(ref double timeSec)
		{
			int num = 0;
			string text = "";
			timeSec = 0.0;
			if (num == 0)
			{
				num = Write("ST?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				timeSec = Conversion.Val(text);
			}
			return num;
		}
		private int SetDetector(SaParameter.DetectorType detector)
		{
			int num = 0;
			string value = "";
			switch (detector)
			{
			case SaParameter.DetectorType.AutoPeak:
				value = "NRM";
				break;
			case SaParameter.DetectorType.PosPeak:
				value = "POS";
				break;
			case SaParameter.DetectorType.NegPeak:
				value = "NEG";
				break;
			case SaParameter.DetectorType.Sample:
				value = "SMP";
				break;
			}
			string text = string.Format("DET {0}", value);
			if (num == 0)
			{
				num = Write(text);
			}
			return num;
		}
		private int GetDetector(ref SaParameter.DetectorType detector)
		{
			int num = 0;
			string text = "";
			if (num == 0)
			{
				num = Write("DET?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				switch (text.Trim().ToUpper())
				{
				case "NEG":
					detector = SaParameter.DetectorType.NegPeak;
					break;
				case "NRM":
					detector = SaParameter.DetectorType.AutoPeak;
					break;
				case "POS":
					detector = SaParameter.DetectorType.PosPeak;
					break;
				case "SMP":
					detector = SaParameter.DetectorType.Sample;
					break;
				default:
					// Unrecognised replies fall back to PosPeak.
					detector = SaParameter.DetectorType.PosPeak;
					break;
				}
			}
			return num;
		}
		private int SetAttenuator(double attDb, bool auto)
		{
			int num = 0;
			if (auto)
			{
				if (num == 0)
				{
					num = Write("AT AUTO");
				}
			}
			else
			{
				string text = string.Format("AT {0}DB", attDb);
				if (num == 0)
				{
					num = Write(text);
				}
			}
			return num;
		}
		private int GetAttenuator(ref double attDb)
		{
			int num = 0;
			string text = "";
			attDb = 0.0;
			if (num == 0)
			{
				num = Write("AT?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				attDb = Conversion.Val(text);
			}
			return num;
		}
		private int SetReferenceLevel(double level, string unit)
		{
			int num = 0;
			string text = unit.ToUpper();
			string text2 = string.Format(CultureInfo.InvariantCulture, "RL {0}{1}", level, text);
			if (num == 0)
			{
				num = Write(text2);
			}
			return num;
		}
		private int GetReferenceLevel(ref double level)
		{
			int num = 0;
			string text = "";
			if (num == 0)
			{
				num = Write("RL?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				level = Conversion.Val(text);
			}
			return num;
		}
		private int SetReferenceLevelOffset(double level)
		{
			int num = 0;
			string text = string.Format(CultureInfo.InvariantCulture, "ROFFSET {0}DB", level);
			if (num == 0)
			{
				num = Write(text);
			}
			return num;
		}
		private int GetReferenceLevelOffset(ref double level)
		{
			int num = 0;
			string text = "";
			if (num == 0)
			{
				num = Write("ROFFSET?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				level = Conversion.Val(text);
			}
			return num;
		}
		private int SetAverageCount(int count)
		{
			return 0;
		}
		private int GetAverageCount(ref int count)
		{
			return 0;
		}
		private int SetTraceMode(SaParameter.TraceModeType TraceMode)
		{
			int result = 0;
			switch (TraceMode)
			{
			case SaParameter.TraceModeType.ClearWrite:
				// The VAVG OFF status is ignored. Only the trace command's status is returned.
				Write("VAVG OFF");
				result = Write("CLRW TRA");
				break;
			case SaParameter.TraceModeType.AverageHold:
				Write("VAVG OFF");
				result = Write("MXMH TRA");
				break;
			case SaParameter.TraceModeType.SingleSweep:
			{
				Write("CLRW TRA");
				// In SingleSweep mode the instrument averages InstParams.SweepCount sweeps via
				// VAVG.
				string text = string.Format("VAVG {0}", InstParams.SweepCount);
				result = Write(text);
				break;
			}
			}
			return result;
		}
		private int GetTraceMode(ref SaParameter.TraceModeType TraceMode)
		{
			return 0;
		}
		private int SetLevelUnit(string unit)
		{
			int num = 0;
			string text = unit.ToUpper();
			string text2 = string.Format("AUNITS {0}", text);
			if (num == 0)
			{
				num = Write(text2);
			}
			return num;
		}
		private int GetLevelUnit(ref string unit)
		{
			int num = 0;
			string text = "";
			if (num == 0)
			{
				num = Write("AUNITS?");
			}
			if (num == 0)
			{
				num = Read(ref text, 0);
			}
			if (num == 0)
			{
				switch (text.Trim().ToUpper())
				{
				case "DBM":
					unit = "dBm";
					break;
				case "DBMV":
					unit = "dBmV";
					break;
				case "DBMA":
					unit = "dBmA";
					break;
				case "V":
					unit = "V";
					break;
				case "W":
					unit = "W";
					break;
				// Unrecognised units fall back to dBm. Each known reply maps to a mixed-case name.
				default:
					unit = "dBm";
					break;
				}
			}
			return num;
		}
		private int ContinuousSweep()
		{
			return Write("CONTS");
		}
		private int SingleSweep()
		{
			return Write("SNGLS");
		}
		private int SetAutoAlignment(bool auto)
		{
			return 0;
		}
		private int SetInternalPreAmp(string setting)
		{
			return 0;
		}
		private int GetInternalPreAmp(ref string setting)
		{
			int result = 0;
			setting = "";
			return result;
		}
		private object GetUncalState(ref bool uncal)
		{
			return 0;
		}
	}
}
