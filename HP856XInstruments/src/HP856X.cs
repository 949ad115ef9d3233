/*
 * Drives a spectrum analyzer over a VISA resource through the InstDriver base class and exposes it
 * as an ISpectrumAnalyzer. Setup writes a full SaParameter to the instrument as a chain of text
 * commands, and ReadParams queries the settings back; both copy the parameters into InstParams,
 * which later calls read. A measurement runs as Sweep, then repeated CheckSweepComplete polls,
 * then GetTrace. The polls count finished single sweeps and start the next one until the target
 * count is reached. GetTrace scales binary trace counts using the cached reference level and trace
 * point count. Most helpers send one command or query and stop at the first nonzero return code.
 */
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
		/// <summary>
		/// Cached copy of the last parameters given to Setup or read by ReadParams; Sweep,
		/// CheckSweepComplete, GetTrace and SetTraceMode take detector, sweep count, trace mode,
		/// trace points and reference level from it.
		/// </summary>
		private SaParameter InstParams;
		public const double KHz = 1000.0;
		public const double MHz = 1000000.0;
		public const double GHz = 1E+09;
		public const double ms = 0.001;
		/// <summary>
		/// Fixed choice lists built in the constructor and handed out by the public properties
		/// below.
		/// </summary>
		private readonly long[] RbwItemsHzValue;
		private readonly long[] VbwItemsHzValue;
		private readonly SaParameter.DetectorType[] DetectorItemsValue;
		private readonly string[] PreampItemsValue;
		private readonly string[] ModelNameArray;
		/// <summary>
		/// Number of single sweeps finished since the last Sweep call; Sweep resets it to 0 and
		/// CheckSweepComplete increments it.
		/// </summary>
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
			// An index outside the array yields an empty string, not an exception.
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
		/// <summary>
		/// Model, live flag and log level are stored on the base before the connection is opened,
		/// so base.Open runs with them already set.
		/// </summary>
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
		/// <summary>
		/// Each step runs only if the previous one returned 0, so the first failure code is
		/// returned and the later commands are not sent. The reply to ERR? is read into resp and
		/// then dropped.
		/// </summary>
		public int Initialize()
		{
			int retCode = 0;
			string resp = "";
			if (retCode == 0)
			{
				retCode = Write("ERR?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				retCode = Write("IP");
			}
			return retCode;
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
		/// <summary>
		/// Sends settings in a fixed order, with every step gated on the previous return code being
		/// 0. Attenuation is set to auto before the reference level offset and the reference level
		/// are sent, and only afterwards gets the requested value. The trace mode is first set to
		/// ClearWrite and then to the requested mode; the return code of that first call is not
		/// checked.
		/// </summary>
		public int Setup(SaParameter Param)
		{
			string resp = "";
			int retCode = 0;
			// The copy is taken before any command is sent, so InstParams holds the new values
			// even when a later step fails.
			InstParams.CopyFrom(Param);
			if (retCode == 0)
			{
				retCode = Write("ERR?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				retCode = Write("LG 10DB");
			}
			if (retCode == 0)
			{
				retCode = SetLevelUnit(Param.YaxisUnit);
			}
			if (retCode == 0)
			{
				retCode = SetStartFrequency(Param.FreqStartHz);
			}
			if (retCode == 0)
			{
				retCode = SetStopFrequency(Param.FreqStopHz);
			}
			if (retCode == 0)
			{
				retCode = SetAttenuator(0.0, true);
			}
			if (retCode == 0)
			{
				retCode = SetReferenceLevelOffset(Param.ReferenceLevelOffset);
			}
			if (retCode == 0)
			{
				retCode = SetReferenceLevel(Param.ReferenceLevel, Param.YaxisUnit);
			}
			if (retCode == 0)
			{
				retCode = SetAttenuator(Param.AttDb, Param.AttAuto);
			}
			if (retCode == 0)
			{
				retCode = SetRbw(Param.RbwHz, Param.RbwAuto);
			}
			if (retCode == 0)
			{
				retCode = SetVbw(Param.VbwHz, Param.VbwAuto);
			}
			// Sweep times below 0.05 s are raised to 0.05 s before they reach SetSweepTime; for
			// example 0.01 becomes 0.05. The check runs even after an earlier failure, but the
			// command itself is still gated on retCode.
			if (Param.SweepTimeS < 0.05)
			{
				Param.SweepTimeS = 0.05;
			}
			if (retCode == 0)
			{
				retCode = SetSweepTime(Param.SweepTimeS, Param.SweepTimeAuto);
			}
			if (retCode == 0)
			{
				SetTraceMode(SaParameter.TraceModeType.ClearWrite);
			}
			if (retCode == 0)
			{
				retCode = SetTraceMode(Param.TraceMode);
			}
			if (retCode == 0)
			{
				retCode = SetDetector(Param.Detector);
			}
			return retCode;
		}
		/// <summary>
		/// Each getter starts from the value already in Param, so a getter that fails leaves that
		/// field unchanged. The getters' return codes are ignored, and the method always returns 0.
		/// </summary>
		public int ReadParams(ref SaParameter Param)
		{
			int result = 0;
			string unit = Param.YaxisUnit;
			GetLevelUnit(ref unit);
			Param.YaxisUnit = unit;
			double value = Param.FreqStartHz;
			GetStartFrequency(ref value);
			// The checked casts throw OverflowException if a read value does not fit the target
			// type.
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
			// SweepCount is not queried; it is only clamped to 1..999, so 0 becomes 1 and 1500
			// becomes 999. ClearWrite then forces it to 1.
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
			// GetSweepPoints always reports 601, so TracePoints becomes 601 and GetTrace reads
			// 1202 bytes.
			GetSweepPoints(ref tracePoints);
			Param.TracePoints = tracePoints;
			// Equal start and stop frequencies turn off the auto flags for RBW and sweep time in
			// Param only; nothing is sent to the instrument.
			if (Param.FreqStartHz == Param.FreqStopHz)
			{
				Param.RbwAuto = false;
				Param.SweepTimeAuto = false;
			}
			InstParams.CopyFrom(Param);
			return result;
		}
		public int Sweep(SaParameter.TraceModeType Mode = SaParameter.TraceModeType.ClearWrite, int SweepCount = 1)
		{
			int retCode = 0;
			// Resets the completed-sweep counter that CheckSweepComplete compares against the
			// target count.
			this.SweepCount = 0;
			switch (Mode)
			{
			// Only AverageHold sends extra commands before the sweep; every other mode goes
			// straight to StartSingleSweep.
			case SaParameter.TraceModeType.AverageHold:
				if (retCode == 0)
				{
					retCode = Write("CLRW TRA");
				}
				if (retCode == 0)
				{
					retCode = Write("MXMH TRA");
				}
				if (retCode == 0)
				{
					retCode = SetDetector(InstParams.Detector);
				}
				break;
			}
			if (retCode == 0)
			{
				retCode = StartSingleSweep();
			}
			return retCode;
		}
		/// <summary>
		/// When a sweep has finished, the counter goes up and the result is compared with
		/// InstParams.SweepCount, or with 1 in SingleSweep mode. With a target of 3, the first two
		/// finished polls each start another single sweep, and the third sets Complete. Complete
		/// stays false while the current sweep is still running.
		/// </summary>
		public int CheckSweepComplete(ref bool Complete)
		{
			bool sweepDone = false;
			// CheckOpc returns its int code boxed as object, so it is converted back here.
			int retCode = Conversions.ToInteger(CheckOpc(ref sweepDone));
			int targetCount = InstParams.SweepCount;
			if (InstParams.TraceMode == SaParameter.TraceModeType.SingleSweep)
			{
				targetCount = 1;
			}
			Complete = false;
			if (sweepDone)
			{
				SweepCount = checked(SweepCount + 1);
				if (SweepCount >= targetCount)
				{
					Complete = true;
				}
				else if (retCode == 0)
				{
					// The next sweep is started only if the status query succeeded.
					retCode = StartSingleSweep();
				}
			}
			return retCode;
		}
		/// <summary>
		/// Each trace point comes back as two bytes, high byte first, and is scaled at a fixed 10
		/// dB per division. traceNum is not used to select a trace; TRA? is always queried.
		/// </summary>
		public int GetTrace(ref double[] Trace, double Offset = 0.0, int traceNum = 1)
		{
			int retCode = 0;
			if (retCode == 0)
			{
				retCode = Write("TDF B");
			}
			if (retCode == 0)
			{
				retCode = Write("TRA?");
			}
			// The buffer size comes from InstParams.TracePoints, so ReadParams or Setup must have
			// set it first. If the read fails, the trace is still filled from the zeroed buffer.
			byte[] rawData = new byte[checked(InstParams.TracePoints * 2)];
			if (retCode == 0)
			{
				retCode = Read(ref rawData, 0);
			}
			int lastIndex = checked(InstParams.TracePoints - 1);
			Trace = new double[checked(lastIndex + 1)];
			double dbPerDiv = 10.0;
			for (int i = 0; i <= lastIndex; i = checked(i + 1))
			{
				int counts = checked(rawData[i * 2] * 256 + rawData[i * 2 + 1]);
				// counts / 60 - 10 places the value relative to the reference level. For example,
				// 600 counts gives 0 and yields ReferenceLevel + Offset, and 540 counts gives -1
				// division, or 10 dB below it.
				Trace[i] = Offset + InstParams.ReferenceLevel + dbPerDiv * (counts / 60.0 - 10.0);
			}
			return retCode;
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
		/// <summary>
		/// The reply is parsed up to the first comma, and its leading field becomes the integer
		/// result. A failed write or read returns 0.
		/// </summary>
		public int QueryError(string ErrMsg)
		{
			int result = 0;
			int retCode = Write("ERR?");
			if (retCode == 0)
			{
				retCode = Read(ref ErrMsg, 256);
			}
			if (retCode == 0)
			{
				result = Conversions.ToInteger(ErrMsg.Split(new char[]
				{
					','
				})[0]);
			}
			return result;
		}
		/// <summary>
		/// Only the function name UpdateDuringSweepMode with a bool in obj1 is handled; it always
		/// answers false. Any other request leaves obj1 and obj2 untouched.
		/// </summary>
		public int MultiFunction(string func, ref object obj1, ref object obj2)
		{
			int retCode = 0;
			if (Operators.CompareString(func, "UpdateDuringSweepMode", false) == 0 && obj1.GetType() == typeof(bool))
			{
				obj1 = false;
			}
			return retCode;
		}
		/// <summary>
		/// Polls the status once before sending SNGLS; the return code of that poll is not used.
		/// </summary>
		private int StartSingleSweep()
		{
			int retCode = 0;
			bool sweepDone = false;
			CheckOpc(ref sweepDone);
			if (retCode == 0)
			{
				retCode = Write("SNGLS");
			}
			return retCode;
		}
		/// <summary>
		/// Outside live mode, the sweep is reported done at once, so the sweep loop finishes
		/// without instrument traffic. In live mode, done means the 4 bit of the integer STB? reply
		/// is set; a reply of 68, for example, sets Complete.
		/// </summary>
		private object CheckOpc(ref bool Complete)
		{
			int retCode = 0;
			string resp = "";
			int status = 0;
			Complete = false;
			if (LiveMode)
			{
				if (retCode == 0)
				{
					retCode = Write("STB?");
				}
				if (retCode == 0)
				{
					retCode = Read(ref resp, 0);
				}
				if (retCode == 0)
				{
					status = Conversions.ToInteger(resp);
				}
				if ((status & 4) != 0)
				{
					Complete = true;
				}
			}
			else
			{
				Complete = true;
			}
			return retCode;
		}
		private int SetStartFrequency(double freqHz)
		{
			int retCode = 0;
			// The value is formatted with the current culture, while sweep time, reference level
			// and offset use the invariant culture.
			string cmd = string.Format("FA {0}HZ", freqHz);
			if (retCode == 0)
			{
				retCode = Write(cmd);
			}
			return retCode;
		}
		private int GetStartFrequency(ref double freqHz)
		{
			int retCode = 0;
			string resp = "";
			if (retCode == 0)
			{
				retCode = Write("FA?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				// Conversion.Val parses the leading numeric part of the reply and yields 0 if
				// there is none.
				freqHz = Conversion.Val(resp);
			}
			return retCode;
		}
		private int SetStopFrequency(double freqHz)
		{
			int retCode = 0;
			string cmd = string.Format("FB {0}HZ", freqHz);
			if (retCode == 0)
			{
				retCode = Write(cmd);
			}
			return retCode;
		}
		private int GetStopFrequency(ref double freqHz)
		{
			int retCode = 0;
			string resp = "";
			if (retCode == 0)
			{
				retCode = Write("FB?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				freqHz = Conversion.Val(resp);
			}
			return retCode;
		}
		private int SetRbw(double rbwHz, bool auto)
		{
			int retCode = 0;
			if (auto)
			{
				if (retCode == 0)
				{
					retCode = Write("RB AUTO");
				}
			}
			else
			{
				string cmd = string.Format("RB {0}HZ", rbwHz);
				if (retCode == 0)
				{
					retCode = Write(cmd);
				}
			}
			return retCode;
		}
		private int GetRbw(ref double rbwHz)
		{
			int retCode = 0;
			string resp = "";
			// The output is zeroed first, so a failed write or read leaves 0 rather than the
			// caller's value.
			rbwHz = 0.0;
			if (retCode == 0)
			{
				retCode = Write("RB?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				rbwHz = Conversion.Val(resp);
			}
			return retCode;
		}
		private int SetVbw(double vbwHz, bool auto)
		{
			int retCode = 0;
			if (auto)
			{
				if (retCode == 0)
				{
					retCode = Write("VB AUTO");
				}
			}
			else
			{
				string cmd = string.Format("VB {0}HZ", vbwHz);
				if (retCode == 0)
				{
					retCode = Write(cmd);
				}
			}
			return retCode;
		}
		private int GetVbw(ref double vbwHz)
		{
			int retCode = 0;
			string resp = "";
			vbwHz = 0.0;
			if (retCode == 0)
			{
				retCode = Write("VB?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				vbwHz = Conversion.Val(resp);
			}
			return retCode;
		}
		private int SetSweepPoints(int points)
		{
			return 0;
		}
		private int GetSweepPoints(ref int points)
		{
			int result = 0;
			// The point count is a fixed 601 and is never queried from the instrument.
			points = 601;
			return result;
		}
		private int SetSweepTime(double timeSec, bool auto)
		{
			int retCode = 0;
			if (auto)
			{
				if (retCode == 0)
				{
					retCode = Write("ST AUTO");
				}
			}
			else
			{
				string cmd = string.Format(CultureInfo.InvariantCulture, "ST {0}S", timeSec);
				if (retCode == 0)
				{
					retCode = Write(cmd);
				}
			}
			return retCode;
		}
		private int GetSweepTime(ref double timeSec)
		{
			int retCode = 0;
			string resp = "";
			timeSec = 0.0;
			if (retCode == 0)
			{
				retCode = Write("ST?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				timeSec = Conversion.Val(resp);
			}
			return retCode;
		}
		/// <summary>
		/// Each DetectorType value in DetectorItems maps to a three-letter code. An unmatched value
		/// leaves the code empty, and "DET " is still sent.
		/// </summary>
		private int SetDetector(SaParameter.DetectorType detector)
		{
			int retCode = 0;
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
			string cmd = string.Format("DET {0}", value);
			if (retCode == 0)
			{
				retCode = Write(cmd);
			}
			return retCode;
		}
		private int GetDetector(ref SaParameter.DetectorType detector)
		{
			int retCode = 0;
			string resp = "";
			if (retCode == 0)
			{
				retCode = Write("DET?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				// The reply is trimmed and upper-cased before matching. Any unrecognized reply
				// maps to PosPeak, and a failed query leaves detector unchanged.
				switch (resp.Trim().ToUpper())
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
					detector = SaParameter.DetectorType.PosPeak;
					break;
				}
			}
			return retCode;
		}
		private int SetAttenuator(double attDb, bool auto)
		{
			int retCode = 0;
			if (auto)
			{
				if (retCode == 0)
				{
					retCode = Write("AT AUTO");
				}
			}
			else
			{
				string cmd = string.Format("AT {0}DB", attDb);
				if (retCode == 0)
				{
					retCode = Write(cmd);
				}
			}
			return retCode;
		}
		private int GetAttenuator(ref double attDb)
		{
			int retCode = 0;
			string resp = "";
			attDb = 0.0;
			if (retCode == 0)
			{
				retCode = Write("AT?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				attDb = Conversion.Val(resp);
			}
			return retCode;
		}
		private int SetReferenceLevel(double level, string unit)
		{
			int retCode = 0;
			// The unit is upper-cased, so "dBm" and level -20 produce "RL -20DBM".
			string cmd = string.Format(CultureInfo.InvariantCulture, "RL {0}{1}", level, unit.ToUpper());
			if (retCode == 0)
			{
				retCode = Write(cmd);
			}
			return retCode;
		}
		private int GetReferenceLevel(ref double level)
		{
			int retCode = 0;
			string resp = "";
			if (retCode == 0)
			{
				retCode = Write("RL?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				level = Conversion.Val(resp);
			}
			return retCode;
		}
		private int SetReferenceLevelOffset(double level)
		{
			int retCode = 0;
			string cmd = string.Format(CultureInfo.InvariantCulture, "ROFFSET {0}DB", level);
			if (retCode == 0)
			{
				retCode = Write(cmd);
			}
			return retCode;
		}
		private int GetReferenceLevelOffset(ref double level)
		{
			int retCode = 0;
			string resp = "";
			if (retCode == 0)
			{
				retCode = Write("ROFFSET?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				level = Conversion.Val(resp);
			}
			return retCode;
		}
		private int SetAverageCount(int count)
		{
			return 0;
		}
		private int GetAverageCount(ref int count)
		{
			return 0;
		}
		/// <summary>
		/// The first Write in each case has its return code ignored; only the second command's code
		/// is returned. Modes without a case send nothing and return 0.
		/// </summary>
		private int SetTraceMode(SaParameter.TraceModeType TraceMode)
		{
			int result = 0;
			switch (TraceMode)
			{
			case SaParameter.TraceModeType.ClearWrite:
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
				// The average count sent is InstParams.SweepCount, so the parameters must be
				// cached before this runs, as Setup does.
				string cmd = string.Format("VAVG {0}", InstParams.SweepCount);
				result = Write(cmd);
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
			int retCode = 0;
			string cmd = string.Format("AUNITS {0}", unit.ToUpper());
			if (retCode == 0)
			{
				retCode = Write(cmd);
			}
			return retCode;
		}
		/// <summary>
		/// Maps the upper-cased reply to the mixed-case unit names used in SaParameter; any other
		/// reply becomes dBm, and a failed query leaves unit unchanged.
		/// </summary>
		private int GetLevelUnit(ref string unit)
		{
			int retCode = 0;
			string resp = "";
			if (retCode == 0)
			{
				retCode = Write("AUNITS?");
			}
			if (retCode == 0)
			{
				retCode = Read(ref resp, 0);
			}
			if (retCode == 0)
			{
				switch (resp.Trim().ToUpper())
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
				default:
					unit = "dBm";
					break;
				}
			}
			return retCode;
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
		/// <summary>
		/// Always reports an empty preamp setting, the only entry in PreampItems.
		/// </summary>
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
