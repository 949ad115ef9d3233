/*
 * Draws spectrum traces with a selectable frequency zone, markers and an optional spec line, and
 * handles mouse and touch input for that zone. The zone is kept as a pair of sweep-point indices
 * plus their frequencies. SetFreqAxis snaps requested ranges onto the sweep grid, and drags,
 * pinches and the config panel all change the zone through it or through Moving. Every drawing
 * override then reads the same zone values. When zoneMode is off, the zone is zoomed to fill the
 * plot width. When it is on, the full sweep is drawn and the area outside the zone is shaded. A
 * finished interaction raises Changed with the final zone.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace SpectrumAnalyzerInterfaces
{
	public class TraceGraph : TraceGraphBasic
	{
		/// <summary>
		/// One-based trace number. Right-click markers are added to this trace through
		/// ActiveTraceIndex, which is zero-based.
		/// </summary>
		public int ActiveTraceNumber { get; set; } = 1;
		public int ActiveTraceIndex => ActiveTraceNumber - 1;
		/// <summary>
		/// Seconds after a left press. Moving within this time pans the view; after it, a drag
		/// draws a selection rectangle instead.
		/// </summary>
		private const double timeout = 0.3;
		private readonly GraphConfiguration configControl = new GraphConfiguration();
		/// <summary>
		/// Transparent overlay that receives all mouse input for the graph. It is anchored to every
		/// side so it keeps covering the control when it is resized.
		/// </summary>
		private readonly Control dragControl = new PictureBox();
		private readonly Button configButton = new Button();
		private readonly MarkerInfoCollection markers = new MarkerInfoCollection();
		/// <summary>
		/// One entry per trace, at the same index as traceParamList. Add, Remove, RemoveAt and
		/// Clear keep the two lists aligned, and markers and peak search look up levels here.
		/// </summary>
		private readonly List<SweepPointInfoCollection> sweepPointsList = new List<SweepPointInfoCollection>();
		private Task task;
		private bool zoneMode;
		private bool movingMode;
		private Point dragStartPoint;
		private DateTime dragStartTime;
		private Rectangle dragRectangle;
		/// <summary>
		/// Distances from the sweep index under the cursor at press time to each zone edge.
		/// Zone-mode dragging uses them to move the zone without changing its width.
		/// </summary>
		private ZoneMoveInfo zoneMoveInfo;
		private SpecLine specLine;
		/// <summary>
		/// Last pinch distance. Zero means no sample has been taken yet, so the first zoom event
		/// only records a distance.
		/// </summary>
		private ulong oldDistance;

		public event SaDisplayEventHandler Changed;
		public event EventHandler<MarkerChangedEventArgs> MarkerChanged;
		public event EventHandler<NotifyXPositionEventArgs> NotifyXPosition;

		/// <summary>
		/// The four zone properties have private setters; they change only through SetFreqAxis,
		/// Moving and the zoom gesture.
		/// </summary>
		public decimal ZoneStarHz { get; private set; }
		public decimal ZoneStopHz { get; private set; }
		public int ZoneStarIndex { get; private set; }
		public int ZoneStopIndex { get; private set; }
		public bool IsOpenConfig => configControl.Visible;
		/// <summary>
		/// Setting a non-null value resets the reference level and units, resets the zone to the
		/// full sweep, and sets the config panel's maximum. A null value is stored, but the old
		/// zone values are left in place.
		/// </summary>
		public override ISpectrumAnalyzerParameter Param
		{
			get => base.Param;
			set
			{
				_param = value;
				if (value == null) return;
				_ref = value.REF;
				yDisplayUnit = yUnit = YUnit.ParseOrDefault(value.UNIT);
				SetFreqAxis(value.FreqSTAR, value.FreqSTOP);
				configControl?.SetMax(value.FreqSTOP);
				Refresh();
			}
		}

		/// <summary>
		/// Wires up the config panel, the button that opens it and the mouse overlay. The
		/// constructor only connects events; no zone exists until Param is set.
		/// </summary>
		public TraceGraph()
		{
			configControl.Dock = DockStyle.Fill;
			configControl.Visible = false;
			// The panel's zone switch only flips the drawing mode; the zone indices stay the same.
			configControl.ZONEChanged += (sender, e) => { zoneMode = e.Value; Refresh(); };
			// The requested range is snapped first, then written back to the panel so it shows the
			// values actually used, and then reported through Changed.
			configControl.FREQChanged += (sender, e) =>
			{
				SetFreqAxis(e.STAR, e.STOP);
				configControl.SetValue(ZoneStarHz, ZoneStopHz, traceParamList);
				Refresh();
				OnChanged(new SaDisplayEventArgs(ZoneStarHz, ZoneStopHz, ZoneStarIndex, ZoneStopIndex));
			};
			configControl.TraceVisibleChanged += (sender, e) =>
			{
				// The event index is used directly on traceParamList, so the panel must list
				// traces in the same order.
				traceParamList[e.Index].Visible = e.Visible;
				Refresh();
			};
			Controls.Add(configControl);
			configButton.Text = "Config";
			configButton.TabStop = false;
			configButton.AutoSize = true;
			configButton.FlatStyle = FlatStyle.Flat;
			configButton.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			configButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			configButton.Click += (sender, e) =>
			{
				configControl.SetValue(ZoneStarHz, ZoneStopHz, traceParamList);
				configControl.Visible = true;
			};
			Controls.Add(configButton);
			// The position is computed from the width at construction time; the Top|Right anchor
			// keeps the button on the right edge after resizing.
			configButton.Location = new Point(Width - configButton.Width, 0);
			dragControl.Parent = this;
			dragControl.SetBounds(0, 0, Width, Height);
			dragControl.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			dragControl.BackColor = Color.Transparent;
			dragControl.MouseDown += DragControl_MouseDown;
			dragControl.MouseMove += DragControl_MouseMove;
			dragControl.MouseUp += DragControl_MouseUp;
			dragControl.DoubleClick += DragControl_DoubleClick;
			dragControl.MouseLeave += DragControl_MouseLeave;
			// Added last, the overlay sits lowest in z-order among the three child controls, so
			// the config button and panel stay clickable above it.
			Controls.Add(dragControl);
			// Any marker change repaints the graph and raises MarkerChanged with freshly formatted
			// values.
			markers.CollectionChanged += Markers_CollectionChanged;
		}

		/// <summary>
		/// Sweep-point data is built from the current _param. Traces added before Param is set get
		/// their info from whatever _param held at that time.
		/// </summary>
		public override void Add(TraceParam item)
		{
			base.Add(item);
			SweepPointInfoCollection info = SweepPointInfoCollection.Create(_param, item);
			sweepPointsList.Add(info);
		}

		public override void Add(string det, string mode, double[] trace)
			=> Add(new TraceParam(det, mode, trace));

		/// <summary>
		/// Removes from traceParamList directly rather than through the base class, then from the
		/// parallel list at the same index.
		/// </summary>
		public override void RemoveAt(int index)
		{
			traceParamList.RemoveAt(index);
			sweepPointsList.RemoveAt(index);
			Refresh();
		}

		/// <summary>
		/// The index is looked up before removal, because the item's position is lost afterwards.
		/// The parallel entry is removed only when the index is within range.
		/// </summary>
		public override bool Remove(TraceParam item)
		{
			int index = traceParamList.IndexOf(item);
			if (0 <= index && index < sweepPointsList.Count)
			{
				sweepPointsList.RemoveAt(index);
			}

			bool result = traceParamList.Remove(item);
			Refresh();
			return result;
		}

		public override void Clear()
		{
			base.Clear();
			sweepPointsList.Clear();
		}

		public void MarkerClear()
			=> markers.Clear();
		public void MarkerRemoveAt(int index)
		{
			if (0 <= index && index < markers.Count)
			{
				markers.RemoveAt(index);
			}
		}
		public bool MarkerExport(string path)
			=> markers?.Export(path) ?? false;
		/// <summary>
		/// Existing markers are replaced only when the file yields at least one marker. An empty
		/// import keeps the current markers and returns false.
		/// </summary>
		public bool MarkerImport(string path)
		{
			var import = MarkerInfoCollection.Import(path);
			if (0 < import.Count)
			{
				markers.Clear();
				markers.AddRange(import);
				return true;
			}
			return false;
		}
		/// <summary>
		/// The trace number is one-based. The peaks found are appended to the existing markers. An
		/// out-of-range number, or a null entry for that trace, adds nothing.
		/// </summary>
		public void PeakSearch(int targetTraceNumber, int count)
		{
			int index = targetTraceNumber - 1;
			if (0 <= index)
			{
				if (index < sweepPointsList?.Count)
				{
					var peaks = sweepPointsList[index]?.PeakSearch(count) ?? new SweepPointInfoCollection();
					markers.AddRange(peaks.ConvertAll(i => new MarkerInfo(targetTraceNumber, i.Frequency)));
				}
			}
		}
		private void Markers_CollectionChanged(object sender, EventArgs e)
		{
			Refresh();
			OnMarkerChanged();
		}

		/// <summary>
		/// Snaps a requested frequency range onto sweep-point indices inside the full sweep.
		/// Example: FreqSTAR 0, FreqSTOP 1000, PTS 11 gives 10 divisions of 100 Hz. A request of
		/// 150..820 gives ratios 0.15 and 0.82, so the start index is ceil(1.5)=2 and the stop
		/// index is floor(8.2)=8. The zone becomes 200..800 Hz, inside the request.
		/// </summary>
		public void SetFreqAxis(decimal starFrequency, decimal stopFrequency)
		{
			var freAxis = _param;
			if (freAxis == null)
			{
				ZoneStarHz = ZoneStopHz = ZoneStarIndex = ZoneStopIndex = 0;
				return;
			}

			var star = freAxis.FreqSTAR;
			var stop = freAxis.FreqSTOP;
			var points = freAxis.PTS;
			// Number of intervals between sweep points; a PTS below 1 gives 0.
			var divides = points < 1 ? 0 : (int)points - 1;

			decimal dFrequency;
			// A zero span would divide by zero in getRatio. The zone instead covers every point,
			// and both edges get the same frequency.
			if (star == stop)
			{
				ZoneStarHz = star;
				ZoneStopHz = stop;
				ZoneStarIndex = 0;
				ZoneStopIndex = divides;
				return;
			}
			else
			{
				var span = stop - star;

				decimal getRatio(decimal frequency)
					=> (frequency - star) / span;

				// Reads dFrequency, which is assigned at the end of this branch before either
				// call.
				decimal calcFreq(int index)
					=> star + index * dFrequency;

				// Requests beyond the sweep are first clamped to FreqSTAR and FreqSTOP, so both
				// ratios stay within 0..1.
				int starIndex = (int)Math.Ceiling(getRatio(Math.Max(star, starFrequency)) * divides);
				int stopIndex = (int)Math.Floor(getRatio(Math.Min(stop, stopFrequency)) * divides);
				// A request that falls between two points gives a start index above the stop
				// index, for example 150..180 gives 2 and 1. The Min/Max swap turns this into
				// 1..2.
				int starIndexFinal = Math.Max(Math.Min(starIndex, stopIndex), 0);   // 0 <= starIndexFinal <= divides
				int stopIndexFinal = Math.Min(Math.Max(starIndex, stopIndex), divides);   // 0 <= stopIndexFinal <= divides
				// With one point or fewer the step is 0, so both zone frequencies equal FreqSTAR.
				dFrequency = points <= 1 ? 0 : (span / (points - 1));

				ZoneStarHz = calcFreq(starIndexFinal);
				ZoneStopHz = calcFreq(stopIndexFinal);
				ZoneStarIndex = starIndexFinal;
				ZoneStopIndex = stopIndexFinal;
			}
		}
		/// <summary>
		/// Index form of the zone setter. The two indices are put in order, the start is kept at 0
		/// or above and the stop at the last point or below, and frequencies are derived from them.
		/// Example on the 11-point 0..1000 Hz sweep: (12, 3) becomes 3..10, that is 300..1000 Hz.
		/// </summary>
		public void SetFreqAxis(int startSweepPoint, int stopSweepPoint)
		{
			var freAxis = _param;
			if (freAxis == null)
			{
				ZoneStarIndex = ZoneStopIndex = 0;
				ZoneStopHz = ZoneStarHz = 0;
				return;
			}

			var star = freAxis.FreqSTAR;
			var stop = freAxis.FreqSTOP;
			var points = freAxis.PTS;
			var divides = points < 1 ? 0 : (int)points - 1;

			int starIndex = Math.Max(Math.Min(startSweepPoint, stopSweepPoint), 0);
			int stopIndex = Math.Min(Math.Max(startSweepPoint, stopSweepPoint), divides);
			ZoneStarIndex = starIndex;
			ZoneStopIndex = stopIndex;

			if (star == stop)
			{
				ZoneStarHz = star;
				ZoneStopHz = stop;
				return;
			}
			else
			{
				decimal span = stop - star;
				decimal frequency = points <= 1 ? 0 : (span / (points - 1));
				decimal calcFrequency(int index)
					=> star + index * frequency;
				ZoneStarHz = calcFrequency(starIndex);
				ZoneStopHz = calcFrequency(stopIndex);
			}
		}

		/// <summary>
		/// Converts the cursor X to a frequency and formats it in hertz; a frequency of exactly 0
		/// is sent as empty text. Nothing is computed when there are no subscribers.
		/// </summary>
		protected virtual void OnNotifyXPosition(MouseEventArgs e)
		{
			if (NotifyXPosition == null)
			{
				return;
			}

			string text = string.Empty;
			Decimal freq = GetFreq<int>(e.X);
			if (freq != 0)
			{
				text = new SIUnit.Hertz(freq).ToString();
			}

			OnNotifyXPosition(new NotifyXPositionEventArgs(text));
		}

		protected virtual void OnNotifyXPosition(NotifyXPositionEventArgs e)
			=> NotifyXPosition?.Invoke(this, e);

		protected virtual void OnChanged(SaDisplayEventArgs e)
			=> Changed?.Invoke(this, e);

		protected override void OnGestureBegin(TouchSupportControl.GestureEventArgs e)
			=> base.OnGestureBegin(e);

		/// <summary>
		/// Each pinch step narrows the zone by one point at both ends when the fingers spread, and
		/// widens it when they close. Example: zone 10..50 becomes 11..49 when spreading. An
		/// unchanged distance returns early, without storing it or calling the base handler.
		/// </summary>
		protected override void OnGestureZoom(TouchSupportControl.GestureEventArgs e)
		{
			if (_param == null)
			{
				return;
			}

			var d = e.Distance;
			if (0 < oldDistance)
			{
				int oldStarIndex = ZoneStarIndex;
				int oldStopIndex = ZoneStopIndex;
				int offset;
				if (oldDistance < d)
				{
					offset = 1;
				}
				else if (d < oldDistance)
				{
					offset = -1;
				}
				else
				{
					return;
				}
				// Last valid sweep index, never below 0.
				int maxIndex = Math.Max(0, (int)_param.PTS - 1);
				int newStarIndex = oldStarIndex + offset;
				int newStopIndex = oldStopIndex - offset;
				newStarIndex = Math.Max(newStarIndex, 0);
				newStopIndex = Math.Min(newStopIndex, maxIndex);
				// Edges that cross meet at their midpoint. Example: 25 and 24 both become
				// (24+25)/2 = 24.
				if (newStopIndex < newStarIndex)
				{
					newStopIndex =
					newStarIndex = (newStopIndex + newStarIndex) / 2;
				}
				SetFreqAxis(newStarIndex, newStopIndex);
				Refresh();
			}
			oldDistance = d;
			base.OnGestureZoom(e);
		}

		/// <summary>
		/// Zoom steps only repaint; the final zone is reported once, here at the end of the
		/// gesture.
		/// </summary>
		protected override void OnGestureEnd(TouchSupportControl.GestureEventArgs e)
		{
			OnChanged(new SaDisplayEventArgs(ZoneStarHz, ZoneStopHz, ZoneStarIndex, ZoneStopIndex));
			Refresh();
			base.OnGestureEnd(e);
		}

		protected virtual void OnMarkerChanged(MarkerChangedEventArgs e)
			=> MarkerChanged?.Invoke(this, e);
		/// <summary>
		/// Pairs each marker with the sweep data of its trace. Levels are formatted with UnitOffset
		/// and LevelUnit, the same way DrawMarkerValue labels them.
		/// </summary>
		private void OnMarkerChanged()
		{
			OnMarkerChanged(new MarkerChangedEventArgs()
			{
				Markers = DisplayMarkerInfoCollection.Create(markers, sweepPointsList, v => Level.GetText(v + UnitOffset, LevelUnit))
			});
		}
		public void RaiseMarkerChanged()
			=> OnMarkerChanged();
		/// <summary>
		/// Runs on a pool thread. It sleeps in 1 ms steps until the timeout has passed since the
		/// press, then replays a left-button move at the current cursor on the UI thread. The
		/// rectangle mode therefore starts even if the mouse is held still. The live button state
		/// checked in MouseMove decides whether anything is drawn.
		/// </summary>
		private void TaskMethod()
		{
			var startTime = dragStartTime;
			while ((DateTime.Now - startTime).TotalSeconds < timeout)
			{
				Thread.Sleep(1);
			}
			Action action = new Action(() =>
			{
				var p = PointToClient(Control.MousePosition);
				DragControl_MouseMove(dragControl, new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0));
			});
			Invoke(action);
		}
		/// <summary>
		/// On a left press it records the start point and time for panning or a rectangle drag, and
		/// starts the hold timer. On a right press it drops a marker on the active trace.
		/// </summary>
		private void DragControl_MouseDown(object sender, MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if ((MouseButtons & MouseButtons.Left) == MouseButtons.Left)
			{
				var rect = GraphRectangle;
				if (rect.X <= e.X && rect.Y <= e.Y
					&& rect.X < rect.Right && rect.Y < rect.Bottom)
				{
					dragStartPoint = e.Location;
					dragStartTime = DateTime.Now;
					if (zoneMode && _param != null)
					{
						int pts = (int)_param.PTS;
						// Maps the press X to a sweep index. Example: PTS 11, graph width 501 and
						// X 250 give 250*10/500 = 5. With a zone of 3..7, the offsets become -2
						// and +2.
						int sweepIndex = e.X * (pts - 1) / (rect.Width - 1);
						if (0 <= sweepIndex && sweepIndex < pts)
						{
							zoneMoveInfo.offsetStarIndex = ZoneStarIndex - sweepIndex;
							zoneMoveInfo.offsetStopIndex = ZoneStopIndex - sweepIndex;
						}
					}
				}
				// A new timer task is started only when none exists or the previous one has
				// finished, so a press while one is still waiting does not queue another.
				if (task == null)
				{
					task = Task.Factory.StartNew(TaskMethod);
				}
				else if (task.IsCompleted)
				{
					task.Dispose();
					task = null;
					task = Task.Factory.StartNew(TaskMethod);
				}
			}
			else if ((MouseButtons & MouseButtons.Right) == MouseButtons.Right)
			{
				decimal freq = GetFreq<int>(e.X);
				int index = ActiveTraceIndex;
				if (0 <= index && index < sweepPointsList.Count)
				{
					// The marker is snapped to the sweep point of the active trace that lies
					// nearest the clicked frequency.
					var info = sweepPointsList[index].FindNearest((double)freq);
					markers.Add(ActiveTraceNumber, info.Frequency);
				}
			}
		}

		/// <summary>
		/// While the left button is held, the current point is clamped to the graph area. Within
		/// the timeout, or once panning has begun, any movement pans through Moving. Otherwise a
		/// normalized selection rectangle is built from the start point and the clamped point. An
		/// empty start point means no press was recorded, because MouseUp resets it.
		/// </summary>
		private void DragControl_MouseMove(object sender, MouseEventArgs e)
		{
			base.OnMouseMove(e);
			var start = dragStartPoint;
			var current = e.Location;
			if ((MouseButtons & MouseButtons.Left) == MouseButtons.Left)
			{
				if (!start.IsEmpty)
				{
					var rect = GraphRectangle;
					var left = rect.X;
					var top = rect.Y;
					var right = rect.Right - 1;
					var bottom = rect.Bottom - 1;
					current.X = Math.Max(current.X, left);
					current.Y = Math.Max(current.Y, top);
					current.X = Math.Min(current.X, right);
					current.Y = Math.Min(current.Y, bottom);
					if ((DateTime.Now - dragStartTime).TotalSeconds < timeout || movingMode)
					{
						if (start != current)
						{
							movingMode = true;
							Moving(e);
						}
					}
					else
					{
						// No rectangle is offered for a zero-span sweep, because it could not be
						// turned into a frequency range.
						if (_param != null && _param.FreqSTAR != _param.FreqSTOP)
						{
							int x = Math.Min(start.X, current.X);
							int width = Math.Abs(start.X - current.X);
							int y = Math.Min(start.Y, current.Y);
							int height = Math.Abs(start.Y - current.Y);
							var newDragRectangle = new Rectangle(x, y, width, height);
							// Repaints only when the rectangle actually changed, to avoid
							// redrawing on every small mouse event.
							if (dragRectangle != newDragRectangle)
							{
								dragRectangle = newDragRectangle;
								Refresh();
							}
						}
					}
				}
			}
			// The position readout is updated on every move, with or without a button held.
			OnNotifyXPosition(e);
		}

		/// <summary>
		/// Handles release of the left button. Drag state is cleared first. A rectangle wider and
		/// taller than 5 px becomes the new zone. Outside zone mode its top sets the reference
		/// level and its height sets ten divisions, with a minimum of 1 per division. Example: top
		/// -20 and bottom -80 give a division of 6. A pan that was in progress is reported through
		/// Changed as well.
		/// </summary>
		private void DragControl_MouseUp(object sender, MouseEventArgs e)
		{
			base.OnMouseUp(e);
			if ((MouseButtons & MouseButtons.Left) == 0)
			{
				var dragRect = dragRectangle;
				dragStartPoint = Point.Empty;
				dragRectangle = Rectangle.Empty;
				if (5 < dragRect.Width && 5 < dragRect.Height)
				{
					var star = dragRect.X;
					var top = dragRect.Y;
					var stop = dragRect.Right;
					var bottom = dragRect.Bottom;
					decimal freqStar = GetFreq<int>(star);
					decimal freqStop = GetFreq<int>(stop);
					SetFreqAxis(freqStar, freqStop);
					if (!zoneMode)
					{
						decimal level = YtoLevel<int>(top);
						decimal divide = Math.Max(1, (level - YtoLevel<int>(bottom)) / 10);
						_ref = level;
						_div = divide;
					}
					OnChanged(new SaDisplayEventArgs(ZoneStarHz, ZoneStopHz, ZoneStarIndex, ZoneStopIndex));
				}
				if (movingMode)
				{
					OnChanged(new SaDisplayEventArgs(ZoneStarHz, ZoneStopHz, ZoneStarIndex, ZoneStopIndex));
					movingMode = false;
				}
				Refresh();
			}
		}

		/// <summary>
		/// Restores the full sweep, the parameter's reference level and 10 per division, and
		/// reports the result.
		/// </summary>
		private void DragControl_DoubleClick(object sender, EventArgs e)
		{
			base.OnDoubleClick(e);
			if (_param != null)
			{
				SetFreqAxis(_param.FreqSTAR, _param.FreqSTOP);
				_ref = _param.REF;
				_div = 10;
				OnChanged(new SaDisplayEventArgs(ZoneStarHz, ZoneStopHz, ZoneStarIndex, ZoneStopIndex));
				Refresh();
			}
		}

		private void DragControl_MouseLeave(object sender, EventArgs e)
			=> OnNotifyXPosition(new NotifyXPositionEventArgs(string.Empty));
		/// <summary>
		/// Pans the view by the movement since dragStartPoint. Vertically, _ref shifts opposite to
		/// the level difference so the traces follow the cursor. Horizontally, outside zone mode
		/// both edges shift by whole sweep points. In zone mode the zone is placed under the cursor
		/// using the offsets saved at press time. Each start coordinate is advanced only when that
		/// axis changed, so motion smaller than one step accumulates.
		/// </summary>
		private void Moving(MouseEventArgs e)
		{
			if (_param == null) return;
			var start = dragStartPoint;
			var current = e.Location;
			bool yModified = false;
			bool xModified = true;
			decimal deltaLevel = YtoLevel<int>(current.Y) - YtoLevel<int>(start.Y);
			if (0 < Math.Abs(deltaLevel))
			{
				_ref -= deltaLevel;
				dragStartPoint.Y = current.Y;
				yModified = true;
			}

			decimal star = _param.FreqSTAR;
			decimal stop = _param.FreqSTOP;
			decimal span = stop - star;
			int points = (int)_param.PTS;
			// Frequency of a sweep index across the full sweep, computed in decimal.
			decimal calcFreq(int index)
				=> star + span * index / (points - 1);
			if (star != stop)
			{
				if (!zoneMode)
				{
					decimal deltaFreq = GetFreq<int>(current.X) - GetFreq<int>(start.X);
					decimal frequency = (stop - star) / (points - 1);
					if (0 == frequency) frequency = 1;
					// The Hz delta is truncated toward zero to whole sweep points; subtracting it
					// moves the zone the opposite way from the drag.
					int deltaIndex = (int)(deltaFreq / frequency);
					if (deltaIndex < 0)
					{
						// Keeps the stop edge on the last point. Example: 11 points, zone 3..8 and
						// deltaIndex -4 would give a stop of 12, so deltaIndex becomes 8-10 = -2
						// and the zone becomes 5..10.
						if (points <= ZoneStopIndex - deltaIndex)
						{
							deltaIndex = ZoneStopIndex - (points - 1);
						}
					}
					else if (0 < deltaIndex && ZoneStarIndex - deltaIndex < 0)
					{
						// Keeps the start edge at 0. Example: zone 3..8 and deltaIndex 5 becomes
						// deltaIndex 3, giving a zone of 0..5.
						deltaIndex = ZoneStarIndex;
					}
					if (deltaIndex == 0)
					{
						xModified = false;
					}
					else
					{
						ZoneStarIndex -= deltaIndex;
						ZoneStopIndex -= deltaIndex;
					}
				}
				else
				{
					xModified = false;
					if (0 <= current.X && current.X < Width)
					{
						// Example: offsets -2 and +2 with the cursor over index 9 on 11 points
						// give a stop of min(11, 10) = 10 and a start of 10-2-2 = 6, so the width
						// is kept.
						int pos = (points - 1) * current.X / (GraphRectangle.Width - 1);
						if (0 < current.X - start.X)
						{
							if (ZoneStopIndex < points - 1)
							{
								ZoneStopIndex = Math.Min(pos + zoneMoveInfo.offsetStopIndex, points - 1);
								ZoneStarIndex = ZoneStopIndex - zoneMoveInfo.offsetStopIndex + zoneMoveInfo.offsetStarIndex;
								xModified = true;
							}
						}
						else if (current.X - start.X < 0)
						{
							if (0 < ZoneStarIndex)
							{
								ZoneStarIndex = Math.Max(pos + zoneMoveInfo.offsetStarIndex, 0);
								ZoneStopIndex = ZoneStarIndex + zoneMoveInfo.offsetStopIndex - zoneMoveInfo.offsetStarIndex;
								xModified = true;
							}
						}
					}
				}
				if (xModified)
				{
					ZoneStarHz = calcFreq(ZoneStarIndex);
					ZoneStopHz = calcFreq(ZoneStopIndex);
					dragStartPoint.X = current.X;
				}
			}
			if (yModified || xModified)
			{
				Refresh();
			}
		}

		/// <summary>
		/// Markers and the drag rectangle are drawn after the base content, so they appear above
		/// the traces.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			DrawMarkers(e.Graphics);
			DrawRectangle(e.Graphics);
		}

		/// <summary>
		/// Outside zone mode, X is mapped across the zone frequencies: logarithmically when
		/// LogScale is on and the left edge is above 0, otherwise linearly. In zone mode the base
		/// mapping is used.
		/// </summary>
		protected override decimal GetFreq<T>(T x)
		{
			if (!zoneMode)
			{
				var ratio = GetHorizontalRatio(x);
				var left = ZoneStarHz;
				var right = ZoneStopHz;
				decimal frequency;
				if (LogScale && 0 < left)
				{
					frequency = FromRangeAndRatioLog(left, right, ratio);
				}
				else
				{
					frequency = FromRangeAndRatioLiner(left, right, ratio);
				}
				return frequency;
			};
			return base.GetFreq<T>(x);
		}

		/// <summary>
		/// Draws 11 horizontal grid lines, the two side borders and one vertical line at each 1..9
		/// multiple of every decade within the zone. Example: for a zone of 1..100 MHz the log span
		/// is 2, so the 3 MHz line sits at (6.477-6)/2 ≈ 0.24 of the width. Lines below the start
		/// exponent are skipped.
		/// </summary>
		protected override void DrawAxisLog(Graphics g, Size s)
		{
			if (zoneMode)
			{
				base.DrawAxisLog(g, s);
				return;
			}
			using (var p = new Pen(ForeColor))
			{
				float width = s.Width - 1;
				float height = s.Height - 1;
				for (int i = 0; i <= 10; i++)
				{
					float y = i * height / 10f;
					g.DrawLine(p, 0, y, width, y);
				}
				g.DrawLine(p, 0, 0, 0, height);
				g.DrawLine(p, width, 0, width, height);

				// Log scale 1-2-3-4....
				if (_param != null)
				{
					double start = (double)ZoneStarHz;
					double stop = (double)ZoneStopHz;
					if (ZoneStopHz - ZoneStarIndex + 1 < 2 || start == 0 || stop < start) return;
					double startExp = Math.Log10(start);
					double stopExp = Math.Log10(stop);
					var expMargin = stopExp - startExp;
					for (int e = (int)Math.Floor(startExp); e < stopExp; e++)
					{
						for (int i = 0; i < 10; i++)
						{
							double v = e;
							if (0 < i)
							{
								v += Math.Log10(i);
							}
							if (v < startExp) continue;
							double r = expMargin == 0 ? 0 : (v - startExp) / expMargin;
							float x = (float)(width * r);
							g.DrawLine(p, x, 0, x, height);
						}
					}
				}
			}
		}
		/// <summary>
		/// zoneMode chooses between the zoomed view and the full sweep with a shaded zone.
		/// </summary>
		protected override void DrawTrace(Graphics g, Size s)
		{
			if (zoneMode)
			{
				DrawTraceZone(g, s);
				DrawZone(g, s);
				return;
			}
			DrawTraceZoom(g, s);
		}
		protected override void DrawTraceLog(Graphics g, Size s)
		{
			if (zoneMode)
			{
				DrawTraceZoneLog(g, s);
				DrawZoneLog(g, s);
				return;
			}
			DrawTraceZoomLog(g, s);
		}

		/// <summary>
		/// Stretches only the points ZoneStarIndex..ZoneStopIndex over the full width, using x = (p
		/// - i1)/(i2 - i1)*width. Example: a zone of 10..20 on a width of 400 puts point 15 at 200.
		/// A one-point zone gives 0/0 = NaN, which is forced to 0, and a second point at the right
		/// edge is added so DrawLines has the two points it needs.
		/// </summary>
		private void DrawTraceZoom(Graphics g, Size s)
		{
			var freq = _param;
			if (_param == null || freq.PTS < 2)
			{
				return;
			}

			float width = s.Width - 1;
			for (int i = 0; i < traceParamList.Count; i++)
			{
				var tp = traceParamList[i];
				var trace = tp.Trace;
				if (trace == null || trace.Length < 2 || !tp.Visible)
				{
					continue;
				}

				var point = new List<PointF>();
				var peak = new KeyValuePair<int, double>(0, double.MinValue);

				int i1 = ZoneStarIndex;
				int i2 = ZoneStopIndex;
				for (int p = i1; p <= i2 && p < trace?.Length; p++)
				{
					double value = trace[p];
					float x = (float)(p - i1) / (i2 - i1) * width;
					float y = (float)LevelToY<double>(value);
					if (float.IsNaN(x))
					{
						x = 0;
					}
					point.Add(new PointF(x, y));
					if (peak.Value < value)
					{
						peak = new KeyValuePair<int, double>(p, value);
					}
				}
				if (1 == point.Count)
				{
					point.Add(new PointF(width, point[0].Y));
				}
				g.DrawLines(new Pen(TraceColor.Get(i)), point.ToArray());
			}
		}
		/// <summary>
		/// Places each zone point by the log of its frequency, interpolated linearly between
		/// ZoneStarHz and ZoneStopHz. Example: for a zone of 1..100 MHz, the midpoint is 50.5 MHz,
		/// so it lands at (7.703-6)/2 ≈ 0.85 of the width. A start of 0 Hz returns early, because
		/// its logarithm is undefined.
		/// </summary>
		private void DrawTraceZoomLog(Graphics g, Size s)
		{
			var freq = _param;
			int starIndex = ZoneStarIndex;
			int stopIndex = ZoneStopIndex;
			int count = ZoneStopIndex - ZoneStarIndex + 1;
			if (freq == null || count < 1 || ZoneStarHz == 0)
			{
				return;
			}

			#region Value calculation
			// Core optimization code.... transferring complex operations to local variables.
			(double, double) Plot(decimal value)
			{
				double v = (double)value;
				return (v, v == 0 ? 0 : Math.Log10(v));
			}
			(double stopFrequency, double stopExponent) = Plot(ZoneStopHz);
			(double starFrequency, double starExponent) = Plot(ZoneStarHz);
			var expMargin = stopExponent - starExponent;
			var expMarginInverse = 1d / expMargin;
			#endregion

			float width = s.Width - 1;
			for (int count1 = 0; count1 < traceParamList.Count; count1++)
			{
				var tp = traceParamList[count1];
				var trace = tp.Trace;
				if (trace == null || trace.Length < 2 || !tp.Visible)
				{
					continue;
				}

				var point = new List<PointF>();
				var peak = new
				{
					x = 0f,
					y = 0f,
					f = 0d,
					v = double.MinValue,
				};

				// With a single point the step is 0, so every point maps to ratio 0.
				var deltaRatio = count <= 1 ? 0 : 1d / (count - 1);
				for (int p = starIndex; p <= stopIndex && p < trace?.Length; p++)
				{
					var r = (p - starIndex) * deltaRatio;
					var f = (double)FromRangeAndRatioLiner(starFrequency, stopFrequency, r);
					double ratio = (Math.Log10(f) - starExponent) * expMarginInverse;
					double value = trace[p];

					float x = (float)(ratio * (s.Width - 1));
					float y = (float)LevelToY<double>(value);
					if (float.IsNaN(x))
					{
						x = 0;
					}
					point.Add(new PointF(x, y));
					if (peak.v < value)
					{
						peak = new
						{
							x = x,
							y = y,
							f = f,
							v = value
						};
					}
				}
				if (1 == point.Count)
				{
					point.Add(new PointF(width, point[0].Y));
				}
				using (Pen pen = new Pen(TraceColor.Get(count1)))
				{
					g.DrawLines(pen, point.ToArray());
					point.Clear();
				}
			}
		}

		/// <summary>
		/// Draws every sweep point at an even pitch across the width. Example: width 501 and PTS 11
		/// give a pitch of 50. The zone is shown separately by DrawZone.
		/// </summary>
		private void DrawTraceZone(Graphics g, Size s)
		{
			var freq = _param;
			if (freq == null || freq.PTS < 2)
			{
				return;
			}

			float pitch = (s.Width - 1) / (float)(freq.PTS - 1);
			for (int i = 0; i < traceParamList.Count; i++)
			{
				var tp = traceParamList[i];
				var trace = tp.Trace;
				if (trace == null || trace.Length < 2 || !tp.Visible)
				{
					continue;
				}

				var point = new List<PointF>();
				var peak = new KeyValuePair<int, double>(0, double.MinValue);

				for (int p = 0; p < trace?.Length; p++)
				{
					double value = trace[p];
					float x = p * pitch;
					float y = (float)LevelToY<double>(value);
					if (float.IsNaN(x))
					{
						x = 0;
					}
					point.Add(new PointF(x, y));
					if (peak.Value < value && ZoneStarIndex <= p && p <= ZoneStopIndex)
					{
						peak = new KeyValuePair<int, double>(p, value);
					}
				}
				g.DrawLines(new Pen(TraceColor.Get(i)), point.ToArray());
			}
		}

		/// <summary>
		/// Log-scale version of DrawTraceZone: every point is placed by the log of its frequency
		/// within FreqSTAR..FreqSTOP. It returns when FreqSTAR is 0, because its logarithm is
		/// undefined.
		/// </summary>
		protected virtual void DrawTraceZoneLog(Graphics g, Size s)
		{
			var freq = _param;
			double stopFrequency = (double)freq.FreqSTOP;
			double starFrequency = (double)freq.FreqSTAR;
			double pts = (double)freq.PTS;
			if (freq == null || pts < 2 || starFrequency == 0)
			{
				return;
			}
			var deltaPitch = 1d / (pts - 1);
			var starExponent = starFrequency == 0 ? 0 : Math.Log10(starFrequency);
			var expMargin = (stopFrequency == 0 ? 0 : Math.Log10(stopFrequency)) - starExponent;
			var expMarginInverse = 1d / expMargin;
			for (int i = 0; i < traceParamList.Count; i++)
			{
				var tp = traceParamList[i];
				var trace = tp.Trace;
				if (trace == null || trace.Length < 2 || !tp.Visible)
				{
					continue;
				}

				var point = new List<PointF>();
				var peak = new
				{
					x = 0f,
					y = 0f,
					f = 0d,
					v = double.MinValue,
				};
				for (int p = 0; p < trace?.Length; p++)
				{
					double frequency = (double)FromRangeAndRatioLiner(starFrequency, stopFrequency, p * deltaPitch);
					double ratio = (Math.Log10(frequency) - starExponent) * expMarginInverse;
					double value = trace[p];

					float x = (float)(ratio * (s.Width - 1));
					float y = (float)LevelToY<double>(value);
					point.Add(new PointF(x, y));
					if (peak.v < value)
					{
						peak = new
						{
							x = x,
							y = y,
							f = frequency,
							v = value
						};
					}
				}
				using (Pen pen = new Pen(TraceColor.Get(i)))
				{
					g.DrawLines(pen, point.ToArray());
					point.Clear();
				}
			}
		}

		/// <summary>
		/// Shades the areas outside the zone with the foreground colour at alpha 128 and labels
		/// both edges in bold. Edge X is width*index/(PTS-1). The start label sits left of its edge
		/// unless that would pass 0. The stop label sits right of its edge unless that would pass
		/// the right side. If the labels would overlap, the stop label is raised one text height.
		/// </summary>
		private void DrawZone(Graphics g, Size s)
		{
			string calcF(decimal frequency) => new SIUnit.Hertz(frequency).ToString();
			if (_param != null)
			{
				Brush brush = new SolidBrush(ForeColor);
				Brush region = new SolidBrush(Color.FromArgb(128, ForeColor));
				Font fnt;
				int w = s.Width - 1;
				decimal calcX(decimal v) => w * v / (_param.PTS - 1);
				SizeF calcs(string text) => g.MeasureString(text, fnt);
				int h = s.Height - 1;

				float x1 = (float)calcX(ZoneStarIndex);
				float x2 = (float)calcX(ZoneStopIndex);
				g.FillRectangle(region, 0, 0, x1 - 0, h);
				g.FillRectangle(region, x2, 0, w - x2, h);
				string freqText1 = calcF(ZoneStarHz);
				string freqText2 = calcF(ZoneStopHz);
				// fnt must be assigned here, before calcs is first called, because calcs reads it.
				fnt = new Font(Font, FontStyle.Bold);
				var s1 = calcs(freqText1);
				var s2 = calcs(freqText2);
				var h1 = (x1 - s1.Width) < 0 ? x1 : x1 - s1.Width;
				var h2 = (x2 + s2.Width) < s.Width ? x2 : x2 - s2.Width;
				var v2 = h2 < h1 + s1.Width ? h - s2.Height * 2 : h - s2.Height;
				g.DrawString(freqText1, fnt, brush, h1, h - s1.Height);
				g.DrawString(freqText2, fnt, brush, h2, v2);
			}
		}
		/// <summary>
		/// Same shading and labels as DrawZone, but each edge is placed by the log position of its
		/// index's frequency within the full sweep.
		/// </summary>
		private void DrawZoneLog(Graphics g, Size s)
		{
			string GetFrequencyString(decimal value)
				=> new SIUnit.Hertz(value).ToString();

			var freq = _param;
			var points = (double)freq.PTS;
			if (freq == null || points < 2 || freq.FreqSTAR == 0)
			{
				return;
			}

			#region Value calculation
			// Core optimization code.... transferring complex operations to local variables.
			(double, double) Plot(decimal value)
			{
				double v = (double)value;
				return (v, v == 0 ? 0 : Math.Log10(v));
			}
			(double stopFrequency, double stopExponent) = Plot(freq.FreqSTOP);
			(double starFrequency, double starExponent) = Plot(freq.FreqSTAR);
			var ratio = 1 / (points - 1);
			var expMargin = stopExponent - starExponent;
			var expMarginInverse = 1d / expMargin;
			float CalculateX(int index)
				=> (float)((Math.Log10((double)FromRangeAndRatioLiner(starFrequency, stopFrequency, index * ratio)) - starExponent) * expMarginInverse * (s.Width - 1));
			#endregion
			var x1 = CalculateX(ZoneStarIndex);
			var x2 = CalculateX(ZoneStopIndex);
			var width = s.Width - 1;
			var height = s.Height - 1;

			Color c = ForeColor;
			using (Brush brush = new SolidBrush(Color.FromArgb(128, c)))
			{
				g.FillRectangle(brush, 0, 0, x1, height);
				g.FillRectangle(brush, x2, 0, width - x2, height);

				using (var font = new Font(Font, FontStyle.Bold))
				using (Brush frontBrush = new SolidBrush(c))
				{
					string starFreqText = GetFrequencyString(ZoneStarHz);
					string stopFreqText = GetFrequencyString(ZoneStopHz);
					SizeF starTextSize = g.MeasureString(starFreqText, font);
					SizeF stopTextSize = g.MeasureString(stopFreqText, font);
					var starX = x1 - starTextSize.Width < 0 ? x1 : x1 - starTextSize.Width;
					var stopX = x2 + stopTextSize.Width < s.Width ? x2 : x2 - stopTextSize.Width;
					var stopY = stopX < starX + starTextSize.Width ? height - stopTextSize.Height * 2 : height - stopTextSize.Height;
					var starY = height - starTextSize.Height;
					g.DrawString(starFreqText, font, frontBrush, starX, starY);
					g.DrawString(stopFreqText, font, frontBrush, stopX, stopY);
				}
			}
		}

		/// <summary>
		/// In the zoomed linear-frequency view, the axis shows the zone edge frequencies and the
		/// number of points shown. Example: a zone of 10..20 prints 11.
		/// </summary>
		protected override void DrawHorizontalAxis(Graphics g)
		{
			if (_param == null || _param.FreqSTAR == _param.FreqSTOP || zoneMode)
			{
				base.DrawHorizontalAxis(g);
				return;
			}
			var f1 = new SIUnit.Hertz(ZoneStarHz);
			var f2 = new SIUnit.Hertz(ZoneStopHz);
			string sp = (ZoneStopIndex - ZoneStarIndex + 1).ToString(formatSweepPoint);
			DrawHorizontalAxis(g, f1, sp, f2);
		}

		/// <summary>
		/// Draws the selection rectangle with an outline and a fill at alpha 64, plus a dot of
		/// radius 5 at the drag start point.
		/// </summary>
		private void DrawRectangle(Graphics g)
		{
			if (dragRectangle != Rectangle.Empty)
			{
				g.DrawRectangle(Pens.DeepSkyBlue, dragRectangle);
				g.FillRectangle(new SolidBrush(Color.FromArgb(64, Color.DeepSkyBlue)), dragRectangle);

				var p = dragStartPoint;
				int radius = 5;
				g.FillEllipse(new SolidBrush(Color.DeepSkyBlue), p.X - radius, p.Y - radius, radius * 2, radius * 2);
			}
		}

		/// <summary>
		/// Maps spec-line points onto the plot. Levels are shifted by the difference between the
		/// two unit enum values. X uses the shown frequency range: the full sweep in zone mode,
		/// otherwise the zone, in log form when LogScale is on. Y puts ref+UnitOffset at the top
		/// and 10 divisions below it at the bottom. Example: ref 0, div 10 and a level of -50 land
		/// at half height. If the line's bounding box lies entirely outside the plot, a red message
		/// is drawn instead.
		/// </summary>
		protected override void DrawSpecLine(Graphics g, Size size)
		{
			if (specLine == null)
			{
				return;
			}
			var width = size.Width - 1;
			var height = size.Height - 1;
			if (width <= 0 || height <= 0)
			{
				return;
			}

			// Unit conversion
			YUnitType lineUnit = YUnit.ParseOrDefault(specLine.Unit);
			YUnitType displayUnit = yDisplayUnit;
			int offset = (int)displayUnit - (int)lineUnit;
			var points = specLine.Points.ConvertAll(new Converter<SpecPoint, SpecPoint>(p => new SpecPoint(p.Frequency, p.Level + offset)));
			bool log = LogScale;

			// A null frequency counts as 0.
			double dbl(decimal? dec) => (double)(dec ?? 0);
			double value, lower, upper;
			if (zoneMode)
			{
				var freq = _param;
				lower = dbl(freq.FreqSTAR);
				upper = dbl(freq.FreqSTOP);
			}
			else
			{
				lower = (double)ZoneStarHz;
				upper = (double)ZoneStopHz;
			}
			if (log)
			{
				lower = Math.Log10(lower);
				upper = Math.Log10(upper);
			}

			var specPoints = points.ConvertAll(new Converter<SpecPoint, PointF>(p =>
			{
				value = p.Frequency;
				if (log)
				{
					value = Math.Log10(value);
				}
				float xr = (float)((value - lower) / (upper - lower));
				float yr = ((float)p.Level - ((float)_ref + UnitOffset)) / ((float)-_div * 10f);
				return new PointF(width * xr, height * yr);
			}));

			float left = float.MaxValue;
			float top = float.MaxValue;
			float right = float.MinValue;
			float bottom = float.MinValue;
			foreach (PointF p in specPoints)
			{
				left = Math.Min(left, p.X);
				top = Math.Min(top, p.Y);
				right = Math.Max(right, p.X);
				bottom = Math.Max(bottom, p.Y);
			}
			Color c = Color.FromArgb(255, 0, 0);
			if (right < 0 || width < left || bottom < 0 || height < top)
			{
				using (Brush brush = new SolidBrush(c))
				{
					g.DrawString("Spec line is out of range.", Font, brush, 0, 0);
				}
				return;
			}

			using (Pen pen = new Pen(c, 2))
			{
				g.DrawLines(pen, specPoints.ToArray());
			}
		}

		/// <summary>
		/// Each marker is drawn at the sweep point of its trace nearest the stored frequency.
		/// Markers whose trace index is out of range are skipped. Labels are numbered from 1.
		/// </summary>
		protected virtual void DrawMarkers(Graphics g)
		{
			for (int i = 0; i < markers.Count; i++)
			{
				var marker = markers[i];
				int index = marker.TargetTraceIndex;
				if (0 <= index && index < sweepPointsList.Count)
				{
					var point = sweepPointsList[index].FindNearest(marker.Frequency);
					var x = (float)FreqToX(point.Frequency);
					var y = (float)LevelToY<double>(point.Level);
					DrawMarkerPolygon(g, i, index, x, y);
					DrawMarkerValue(g, i, index, point.Frequency, point.Level);
				}
			}
		}
		/// <summary>
		/// Input coordinates are relative to the graph rectangle and are moved into control
		/// coordinates. This draws a downward triangle whose tip is 10 px above the point, with the
		/// marker number beside it.
		/// </summary>
		protected void DrawMarkerPolygon(Graphics g, int markerIndex, int targetTraceIndex, float x, float y)
		{
			var rect = GraphRectangle;
			x += rect.X;
			y += rect.Y;
			y -= 10;
			PointF[] p = new PointF[]
			{
				new PointF(x, y),
				new PointF(x - 5, y - 10),
				new PointF(x + 5, y - 10)
			};
			using (Brush brush = new SolidBrush(TraceColor.Get(targetTraceIndex)))
			{
				g.FillPolygon(brush, p);
				g.DrawString((markerIndex + 1).ToString(), Font, brush, x + 10, y - Font.Height);
			}
		}
		/// <summary>
		/// Draws one line per marker at the right edge of the graph rectangle, stacked by marker
		/// index. A line that would reach the bottom of the rectangle is not drawn.
		/// </summary>
		protected void DrawMarkerValue(Graphics g, int markerIndex, int targetTraceIndex, double frequency, double level)
		{
			var rect = GraphRectangle;
			var hertz = new SIUnit.Hertz((decimal)frequency);
			var unit = Level.GetText(level + UnitOffset, LevelUnit);
			string txt = $"{markerIndex + 1}, {hertz}, {unit}";
			var size = g.MeasureString(txt, Font);
			float x = rect.Right - 1 - size.Width;
			float y = rect.Top + size.Height * (markerIndex);
			if (rect.Bottom <= (y + Font.Height))
			{
				return;
			}
			using (Brush brush = new SolidBrush(TraceColor.Get(targetTraceIndex)))
			{
				g.DrawString(txt, Font, brush, x, y);
			}
		}

		/// <summary>
		/// Stores the line and repaints; null removes it.
		/// </summary>
		public void SetSpecLine(SpecLine obj)
		{
			specLine = obj;
			Refresh();
		}

		/// <summary>
		/// Returns X relative to the graph rectangle's left edge, or -1 if conversion fails.
		/// Failure covers no parameters, fewer than 2 points, a log of a non-positive value, or a
		/// zero span. All of these are thrown and caught inside the method. The frequency range is
		/// chosen the same way as in DrawSpecLine.
		/// </summary>
		private float FreqToX(double f)
		{
			float x = -1;
			try
			{
				var param = _param;
				if (param == null) throw new Exception("require measurement parameters.");
				if (param.PTS < 2) throw new Exception("require over 1 sweep points.");

				double start, stop;
				if (zoneMode)
				{
					start = (double)param.FreqSTAR;
					stop = (double)param.FreqSTOP;
				}
				else
				{
					start = (double)ZoneStarHz;
					stop = (double)ZoneStopHz;
				}
				if (_logScale)
				{
					start = Math.Log10(start);
					stop = Math.Log10(stop);
					f = Math.Log10(f);
				}
				foreach (double d in new double[] { start, stop, f })
				{
					if (double.IsNaN(d) || double.IsInfinity(d)) throw new Exception("invalid value.");
				}
				if (start == stop) throw new Exception("zero span.");
				float r = (float)((f - start) / (stop - start));
				if (float.IsNaN(r) || float.IsInfinity(r)) throw new Exception("invalid value.");
				var rect = GraphRectangle;
				x = rect.Width * r;
			}
			catch (Exception)
			{
			}
			return x;
		}

		/// <summary>
		/// Offsets saved on mouse down in zone mode and read by Moving.
		/// </summary>
		private struct ZoneMoveInfo
		{
			public int offsetStarIndex;
			public int offsetStopIndex;
		}
	}
}
