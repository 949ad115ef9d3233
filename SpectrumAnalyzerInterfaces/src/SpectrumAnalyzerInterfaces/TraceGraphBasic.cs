/*
 * A touch-capable WinForms control that paints a spectrum-analyzer style screen. The top area
 * holds a header with attenuation, reference, sweep time and bandwidths, then a sweep count line
 * and a legend entry per trace; below it sit a 10×10 grid with level labels, each trace with a
 * marker on its peak, and an axis line at the bottom. Param supplies the analyzer settings and
 * also seeds Ref and both level units, so it must be set before traces are passed to Add, which
 * rejects traces longer than PTS. OnPaint draws the header, renders the grid and traces into an
 * off-screen bitmap sized to GraphRectangle, then draws the axis. The frequency axis is
 * logarithmic only when LogScale is on and Param has a nonzero span. Pixel-to-value helpers such
 * as GetXValue and YtoLevel invert the level and frequency mapping used for drawing.
 */
using System;
using SIUnit;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using TouchSupportControl;

namespace SpectrumAnalyzerInterfaces {
    public class TraceGraphBasic : TouchableControl {
        /// <summary>
        /// Custom numeric format, so for example a PTS of 1001 renders as "1001 pts".
        /// </summary>
        protected const string formatSweepPoint = "0 pts";

        /// <summary>
        /// グラフの縦横の分割数。
        /// </summary>
        protected const int divisions = 10;

        /// <summary>
        /// Initial level step per grid division, used to seed _div.
        /// </summary>
        protected const int defaultDiv = 10;

        /// <summary>
        /// Levelの単位。
        /// </summary>
        protected YUnitType yUnit;

        /// <summary>
        /// Unit chosen for display through LevelUnit; its difference from yUnit becomes UnitOffset.
        /// </summary>
        protected YUnitType yDisplayUnit;

        protected ISpectrumAnalyzerParameter _param;

        /// <summary>
        /// A trace's list index decides its color through TraceColor.Get, its legend position and
        /// the text line of its marker value.
        /// </summary>
        protected readonly List<TraceParam> traceParamList = new List<TraceParam>();

        /// <summary>
        /// Level at the top grid line. It starts from Param's REF but can be changed through Ref
        /// without touching Param.
        /// </summary>
        protected decimal _ref;

        /// <summary>
        /// Level drop per division; ten divisions span 10 × _div from top to bottom.
        /// </summary>
        protected decimal _div = (decimal)defaultDiv;

        protected bool _logScale;

        /// <summary>
        /// Assigning null stores null and returns without repainting, leaving _ref and both units
        /// as they were.
        /// </summary>
        public virtual ISpectrumAnalyzerParameter Param {
            get => _param;
            set {
                this._param = value;
                if (null == value) {
                    return;
                }
                this._ref = value.REF;
                // Resets the display unit to the parameter's own unit, so UnitOffset returns to 0;
                // an unrecognized UNIT string becomes the default YUnitType.
                yDisplayUnit = yUnit = YUnit.ParseOrDefault(value.UNIT);
                this.Refresh();
            }
        }

        /// <summary>
        /// Moving Ref away from Param.REF shifts the grid and labels, and makes the header show '*'
        /// before "Ref".
        /// </summary>
        public decimal Ref {
            get => this._ref;
            set {
                this._ref = value;
                this.Refresh();
            }
        }

        /// <summary>
        /// A value of 0 makes LevelToY place every sample at the top edge.
        /// </summary>
        public decimal Div {
            get => this._div;
            set {
                this._div = value;
                this.Refresh();
            }
        }

        public YUnitType LevelUnit {
            get => yDisplayUnit;
            set {
                yDisplayUnit = value;
                this.Refresh();
            }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Cursor Cursor {
            get => base.Cursor;
            set {
                //ダミー。
                //波形をクリックしたときに水平でドラッグするようにしているので、
                //マウスカーソルが指手である必要があるが、ハンドルが変わると困るので
                //これでごまかす。
            }
        }

        public bool IsNullParam => null == _param;

        /// <summary>
        /// Zero span means FreqSTAR equals FreqSTOP; the horizontal axis then shows sweep time
        /// instead of frequency, and log scale is turned off.
        /// </summary>
        public bool IsNullParamOrZeroSpan => null == _param || _param.FreqSTAR == _param.FreqSTOP;

        public bool LogScale {
            get => _logScale;
            set {
                _logScale = value;
                this.Refresh();
            }
        }

        // 波形表示領域
        protected Rectangle GraphRectangle {
            // Example: with Font.Height 12 and Height 300, top is 48 (below four header lines) and
            // height is 300 − 1 − 60 = 239, which leaves the last line free for axis text.
            get {
                int lineHeight = Font.Height;               // 1行の高さ
                int top = lineHeight * 4;                   // ヘッダ4行の下から,縦軸を描き始める
                int height = Height - 1 - lineHeight * 5;   // 最下行は,横軸の表示に使用
                return new Rectangle(0, top, Width - 1, height);
            }
        }

        /// <summary>
        /// 表示単位と元の単位の差
        /// </summary>
        protected virtual int UnitOffset {
            // The raw difference between the two enum values is added to every displayed level;
            // when both units are the same it is 0.
            get => (int)yDisplayUnit - (int)yUnit;
        }

        public TraceGraphBasic() : base() {
            // Lets BackColor carry an alpha value.
            this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
        }

        #region override 画面描画

        protected override void OnMouseMove(MouseEventArgs e) {
            base.OnMouseMove(e);

            // マウスカーソル
            Cursor cursor = GraphRectangle.Contains(e.Location) ? Cursors.Cross : Cursors.Default;
            if(cursor != Cursor) {
                // Assigned through base because this class's Cursor setter ignores assignments;
                // the comparison avoids resetting the cursor on every move.
                base.Cursor = cursor;
            }
        }

        /// <summary>
        /// サイズ変更
        /// </summary>
        /// <param name="e"></param>
        protected override void OnResize(EventArgs e) {
            base.OnResize(e);
            // Layout depends on Width, Height and Font, so the control repaints after every size
            // change.
            Refresh();
        }

        /// <summary>
        /// 画面描画
        /// </summary>
        /// <param name="e">描画領域</param>
        protected override void OnPaint(PaintEventArgs e) {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            // グラフ描画の際のスムージングモードを高品質に設定
            g.SmoothingMode = SmoothingMode.AntiAlias;

            // The graph bitmap covers only GraphRectangle, so the header above it and the axis
            // text below it do not overlap the grid.
            DrawHeaderParameter(g);     // ヘッダパラメータを描く
            DrawGraph(g);               // グラフを描く
            DrawHorizontalAxis(g);

            if (DesignMode) {
                // デザイナならば枠を出す
                ControlPaint.DrawBorder(g, ClientRectangle, Color.Gray, ButtonBorderStyle.Dashed);
            }
        }
        #endregion

        #region 周辺編集メソッド
        /// <summary>
        /// ヘッダパラメータを描く
        /// </summary>
        /// <param name="g"></param>
        private void DrawHeaderParameter(Graphics g) {
            DrawCommonParameter(g);
            DrawSweepCount(g);
            DrawTraceParams(g);
        }

        /// <summary>
        /// ヘッダパラメータのうち、マルチトレースでも単一であるものを描く
        /// </summary>
        /// <param name="g"></param>
        private void DrawCommonParameter(Graphics g) {
            // Null or false gives null, which leaves the cell blank; only true gives '*'.
            char? getAst(bool? @do) {
                return @do ?? false ? '*' : default(char?);
            }
            // Two rows by nine columns, in groups of three columns (marker, label, value):
            // Att/Ref, then SWT, then RBW/VBW.
            object[,] table = new object[,] {
                { null,"Att",null,null,null,null,null,"RBW",null },
                { null,"Ref",null,null,"SWT",null,null,"VBW",null }
            };

            ISpectrumAnalyzerParameter p = _param;

            table[0, 0] = getAst(p?.AutoATT);
            // With no Param this compares Ref against 0.
            table[1, 0] = getAst((p?.REF ?? 0) != Ref);

            table[1, 3] = getAst(p?.AutoSWT);

            table[0, 6] = getAst(p?.AutoRBW);
            table[1, 6] = getAst(p?.AutoVBW);

            table[0, 2] = $"{p?.ATT ?? 0} dB";
            // Ref is shifted by UnitOffset and formatted in the display unit.
            table[1, 2] = Level.GetText(Ref + UnitOffset, LevelUnit);

            table[1, 5] = new Second(p?.SWT ?? 0);

            table[0, 8] = new Hertz(p?.RBW ?? 0);
            table[1, 8] = new Hertz(p?.VBW ?? 0);

            Font f = Font;
            Font bold = new Font(f, FontStyle.Bold);
            float x = 0;
            float y = 0;
            float max = 0;
            float lineHeight = f.Height;

            using (Brush brush = new SolidBrush(ForeColor)) {
                // Cells are walked column by column, and x advances by the widest string in each
                // column so both rows line up. An all-null column adds no width. Value columns
                // (index % 3 == 2) use the regular font and all others use bold.
                for (int column = 0; column < table.GetLength(1); column++) {
                    for (int row = 0; row < table.GetLength(0); row++) {
                        object item = table[row, column];
                        if (null != item) {
                            string value = item.ToString();
                            Font font = 2 == column % 3 ? f : bold;
                            g.DrawString(value, font, brush, x, y + (row * lineHeight));
                            max = Math.Max(max, g.MeasureString(value, font).Width);
                        }
                    }
                    x += max;
                    max = 0;
                }
            }
        }

        /// <summary>
        /// ヘッダパラメータのうち、スイープ数を描く
        /// </summary>
        /// <param name="g"></param>
        private void DrawSweepCount(Graphics g) {
            // Drawn on the third header line; it shows 0 when Param is null.
            string wording = "Count" + " " + (_param?.CNT ?? 0m);

            Font font = Font;
            using (Brush brush = new SolidBrush(ForeColor)) {
                g.DrawString(wording, Font, brush, 0, font.Height * 2);
            }
        }
        /// <summary>
        /// ヘッダパラメータのうち、マルチトレースにかかわるものを描く
        /// </summary>
        /// <param name="g"></param>
        private void DrawTraceParams(Graphics g) {
            Font font = Font;
            int lineHeight = font.Height;
            float x = 0;
            // Legend entries sit on the fourth header line. Each is a dot of diameter lineHeight −
            // 4 followed by "det mode " in the trace color, placed left to right with no wrapping.
            float y = lineHeight * 3;
            float radius = lineHeight - 4;

            for (int index = 0; index < traceParamList.Count; index++) {
                string wording = traceParamList[index].FormattedString;

                using (Brush brush = new SolidBrush(TraceColor.Get(index))) {
                    g.FillEllipse(brush, new RectangleF(x, y, radius, radius));
                    x += radius;
                    g.DrawString(wording, font, brush, x, y);
                    x += g.MeasureString(wording, font).Width;
                }
            }
        }

        /// <summary>
        /// Returns early when the control is too small to leave a positive graph area.
        /// </summary>
        private void DrawGraph(Graphics g) {
            Rectangle rect = GraphRectangle;

            Size s = rect.Size;

            if (s.Width <= 0 || s.Height <= 0) {
                return;
            }

            // グラフのみを描くビットマップを作る
            using (Bitmap canvas = new Bitmap(s.Width, s.Height)) {
                using (Graphics canvasGraphics = Graphics.FromImage(canvas)) {
                    // Both the grid and the trace use the same choice, so they always agree on
                    // which axis type is shown.
                    bool isLog = this.LogScale && !IsNullParamOrZeroSpan;

                    if (isLog) {
                        DrawAxisLog(canvasGraphics, s);
                    }
                    else {
                        DrawAxis(canvasGraphics, s);
                    }
                    // Grid, then labels, then the DrawSpecLine hook, then traces, so traces are
                    // painted on top.
                    DrawLabels(canvasGraphics, s);

                    DrawSpecLine(canvasGraphics, s);

                    if (isLog) {
                        DrawTraceLog(canvasGraphics, s);
                    }
                    else {
                        DrawTrace(canvasGraphics, s);
                    }
                    g.DrawImage(canvas, rect);
                }
            }
        }

        /// <summary>
        /// 縦横の補助線をひく
        /// </summary>
        /// <param name="g"></param>
        private void DrawAxis(Graphics g, Size s) {
            using (Pen pen = new Pen(ForeColor)) {
                float xMax = s.Width - 1f;
                float yMax = s.Height - 1f;

                // 縦軸と横軸
                for (int x = 0; x <= divisions; x++) {
                    // Example: width 501 gives xMax 500, so vertical lines are drawn at 0, 50, …,
                    // 500; eleven lines are drawn in each direction.
                    float xPos = x * xMax / divisions;
                    float yPos = x * yMax / divisions;
                    g.DrawLine(pen, xPos, 0, xPos, yMax);
                    g.DrawLine(pen, 0, yPos, xMax, yPos);
                }
            }
        }

        /// <summary>
        /// Empty hook that runs after the labels and before the traces.
        /// </summary>
        protected virtual void DrawSpecLine(Graphics g, Size s) {
        }

        /// <summary>
        /// LogScale用の補助線
        /// </summary>
        /// <param name="g"></param>
        /// <param name="s"></param>
        protected virtual void DrawAxisLog(Graphics g, Size s) {
            using (Pen pen = new Pen(ForeColor)) {
                float xMax = s.Width - 1f;
                float yMax = s.Height - 1f;

                // Horizontal level lines match the linear grid; the vertical lines follow
                // frequency decades.
                for (int y = 0; y <= divisions; y++) {
                    float yPos = y * yMax / divisions;
                    g.DrawLine(pen, 0, yPos, xMax, yPos);
                }
                g.DrawLine(pen, 0, 0, 0, yMax);
                g.DrawLine(pen, xMax, 0, xMax, yMax);

                ISpectrumAnalyzerParameter p = _param;
                if (null == p) {
                    return;
                }
                double START = (double)p.FreqSTAR;
                double STOP = (double)p.FreqSTOP;
                // Without at least two points, a start frequency above 0 and STOP ≥ START, only
                // the two edge lines are drawn.
                if (p.PTS < 2 || 0 == START || STOP < START) {
                    return;
                }
                double logSTART = Math.Log10(START);
                double logStop = Math.Log10(STOP);
                double logRange = logStop - logSTART;
                // For each decade i, j = 0 draws the decade line, j = 1 adds log10(1) = 0 and
                // draws the same line again, and j = 2…9 draw the sub-decade lines. Lines below
                // START are skipped; lines past STOP land beyond xMax, outside the bitmap.
                for (int i = (int)Math.Floor(logSTART); i < logStop; i++) {
                    for (int j = 0; j < 10; j++) {
                        double logValue = i;
                        if (0 < j) {
                            logValue += Math.Log10(j);
                        }

                        if (logValue < logSTART) {
                            continue;
                        }
                        // Example: START 50 MHz (log 7.699) and STOP 3 GHz (log 9.477) give a
                        // range of 1.778. The 100 MHz line has ratio (8 − 7.699) / 1.778 ≈ 0.169,
                        // which is x ≈ 84.7 when xMax is 500.
                        double ratio = (logValue - logSTART) / logRange;
                        float xPos = (float)(xMax * ratio);
                        g.DrawLine(pen, xPos, 0, xPos, yMax);
                    }
                }

                pen.Dispose();
            }
        }
        #endregion

        #region Sweep描画周り

        /// <summary>
        /// 目盛り値を各行に表示
        /// </summary>
        /// <param name="g"></param>
        private void DrawLabels(Graphics g, Size s) {
            // Labels go on the nine inner grid lines only. Each is vertically centered on its line
            // and drawn over a BackColor box so the grid line does not cross the text.
            Font font = Font;
            using (Brush text = new SolidBrush(ForeColor))
            using (Brush back = new SolidBrush(BackColor)) {
                // Refからそれぞれのレベルを表す文字列を作り、対応する位置に表示する。
                for (int y = 1; y < 10; y++) {
                    // Example: Ref 0 and Div 10 in matching units give labels −10 to −90.
                    string value = Level.GetText(_ref - (_div * y) + UnitOffset, LevelUnit);
                    SizeF textSize = g.MeasureString(value, font);
                    float yPos = (y * ((s.Height - 1f) / divisions)) - (textSize.Height / 2f);
                    RectangleF textRect = new RectangleF(new PointF(1f, yPos), textSize);

                    g.FillRectangle(back, textRect);
                    g.DrawString(value, font, text, textRect);
                }
            }
        }

        /// <summary>
        /// Traceを描く
        /// </summary>
        /// <param name="g"></param>
        protected virtual void DrawTrace(Graphics g, Size s) {
            // Nothing is drawn without Param or with fewer than two points.
            ISpectrumAnalyzerParameter p = _param;

            if (null == p || p.PTS < 2) {
                return;
            }
            // Pixels per sample: width 501 and PTS 1001 give 0.5. A trace shorter than PTS fills
            // only the left part of the graph.
            float xFactor = (s.Width - 1) / (float)(p.PTS - 1);

            // Trace(最新データ)を描く
            for (int row = 0; row < traceParamList.Count; row++) {
                TraceParam tp = traceParamList[row];
                double[] array = tp.Trace;
                if (array == null || array.Length < 2 || !tp.Visible) {
                    continue;
                }

                List<PointF> plotPoints = new List<PointF>();
                // Strict comparison keeps the first index of the highest value when several
                // samples tie.
                KeyValuePair<int, double> maxPair = new KeyValuePair<int, double>(0, double.MinValue);

                for (int i = 0; i < array.Length; i++) {
                    double point = array[i];
                    float x = i * xFactor;
                    float y = (float)LevelToY(point);

                    if (float.IsNaN(x)) {
                        x = 0f;
                    }
                    plotPoints.Add(new PointF(x, y));

                    if (maxPair.Value < point) {
                        maxPair = new KeyValuePair<int, double>(i, point);
                    }
                }

                g.DrawLines(new Pen(TraceColor.Get(row)), plotPoints.ToArray());
                float xPoint = maxPair.Key * xFactor;
                float yPoint = (float)LevelToY(array[maxPair.Key]);

                // Linear interpolation by index: STAR 0, STOP 1 GHz, PTS 1001 and index 500 give
                // 500 MHz.
                decimal frequency = p.FreqSTAR + (p.FreqSTOP - p.FreqSTAR) / (p.PTS - 1) * maxPair.Key;
                DrawMarkerPolygon(g, row, xPoint, yPoint);
                DrawMarkerValue(g, s, row, (double)frequency, maxPair.Value);
            }
        }

        /// <summary>
        /// Traceを描く(対数表示)
        /// </summary>
        /// <param name="g"></param>
        protected virtual void DrawTraceLog(Graphics g, Size s) {
            // Sample i gets a frequency linearly interpolated at i/(PTS − 1) and is then placed at
            // that frequency's log10 position. Low-index points therefore spread out and
            // high-index points crowd to the right.
            ISpectrumAnalyzerParameter p = _param;
            double freqStop = (double)p.FreqSTOP;
            double freqStar = (double)p.FreqSTAR;
            double sweepPoint = (double)p.PTS;

            if (null == p || sweepPoint < 2 || 0 == freqStar) {
                return;
            }
            // 点の間隔を(0.0〜1.0の範囲で)求める
            double xStep = 1.0 / (sweepPoint - 1);
            // 最小値
            double START = freqStar == 0 ? 0 : Math.Log10(freqStar);
            // (単位上の)範囲
            double range = (freqStop == 0 ? 0 : Math.Log10(freqStop)) - START;
            // Example: start 1 MHz and stop 1 GHz give a range of 3. With PTS 3, the middle
            // point's frequency is 500.5 MHz, log 8.70, ratio (8.70 − 6) / 3 ≈ 0.90, so it sits at
            // 90% of the width.
            double rangeFraction = 1.0 / range;

            // Trace(最新データ)を描く
            for (int row = 0; row < traceParamList.Count; row++) {
                TraceParam tp = traceParamList[row];
                double[] array = tp.Trace;
                if (array == null || array.Length < 2 || !tp.Visible) {
                    continue;
                }

                List<PointF> plotPoints = new List<PointF>();

                // Holds the pixel position, frequency and level of the highest sample; strict
                // comparison keeps the first peak.
                var maximum = (X: 0f, Y: 0f, FREQ: 0.0, LEVEL: double.MinValue);

                for (int i = 0; i < array.Length; i++) {
                    decimal freq = this.FromRangeAndRatioLiner(freqStar, freqStop, i * xStep);
                    double point = array[i];
                    double time = (Math.Log10((double)freq) - START) * rangeFraction;
                    float x = (float)(time * (s.Width - 1));
                    float y = (float)LevelToY(point);

                    plotPoints.Add(new PointF(x, y));

                    if (maximum.LEVEL < point) {
                        maximum = (x, y, (double)freq, point);
                    }
                }

                using (Pen pen = new Pen(TraceColor.Get(row))) {
                    g.DrawLines(pen, plotPoints.ToArray());
                    plotPoints.Clear();
                    DrawMarkerPolygon(g, row, maximum.X, maximum.Y);
                    DrawMarkerValue(g, s, row, maximum.FREQ, maximum.LEVEL);
                }
            }
        }

        protected void DrawMarker(Graphics g, Size s, PointF plotPoint, double frequency, double level, int num) {
            DrawMarkerPolygon(g, num, plotPoint.X, plotPoint.Y);
            DrawMarkerValue(g, s, num, frequency, level);
        }

        /// <summary>
        /// Downward-pointing triangle 10 px wide and 10 px tall, with its tip 10 px above the
        /// point, colored for trace num.
        /// </summary>
        protected void DrawMarkerPolygon(Graphics g, int num, float x, float y) {
            y -= 10f;
            PointF[] MarkerPoints = new PointF[] {
                new PointF(x,y),
                new PointF(x-5f,y-10f),
                new PointF(x+5f,y-10f),
            };
            using (Brush traceBrush = new SolidBrush(TraceColor.Get(num))) {
                g.FillPolygon(traceBrush, MarkerPoints);
            }
        }

        /// <summary>
        /// Drawn right-aligned at the top of the graph. Trace row uses text line row, so each
        /// trace's readout sits on its own line.
        /// </summary>
        protected void DrawMarkerValue(Graphics g, Size s, int row, double frequency, double level) {
            Hertz freq = new Hertz((decimal)frequency);
            string value = Level.GetText(level + UnitOffset, LevelUnit);

            string text = $"{freq}, {value}";
            SizeF textSize = g.MeasureString(text, Font);
            float x = s.Width - 1 - textSize.Width;
            float y = textSize.Height * row;
            using (Brush brush = new SolidBrush(TraceColor.Get(row)))
                g.DrawString(text, Font, brush, x, y);
        }

        /// <summary>
        /// Three axis items: start frequency, point count, and stop frequency, or sweep time when
        /// the span is zero. With no Param they read 0 Hz, "0 pts" and 0 Hz.
        /// </summary>
        protected virtual void DrawHorizontalAxis(Graphics g) {
            ISpectrumAnalyzerParameter p = _param;
            Hertz fstar = new Hertz(p?.FreqSTAR ?? 0m);
            string point = (p?.PTS ?? 0).ToString(formatSweepPoint);
            SiUnitBase last = null == p ? (SiUnitBase)new Hertz(0m) :
                                p.FreqSTAR == p.FreqSTOP ?
                                            new Second(p.SWT) :
                                            new Hertz(p.FreqSTOP);
            DrawHorizontalAxis(g, fstar, point, last);
        }

        /// <summary>
        /// Fewer than two items would leave nothing to spread and would divide by zero below;
        /// drawing is also skipped when the control is shorter than five bold lines.
        /// </summary>
        protected void DrawHorizontalAxis(Graphics g, params object[] items) {
            if (items.Length < 2) {
                return;
            }
            int y = Height - 1;
            Font boldFont = new Font(Font, FontStyle.Bold);
            if (y < (5 * boldFont.Height))
                return;
            using (Brush brush = new SolidBrush(ForeColor)) {
                for (int cnt = 0; cnt < items.Length; cnt++) {
                    string text = items[cnt]?.ToString();
                    if (null != text) {
                        // The first item is left-aligned and the last right-aligned. Example:
                        // Width 601, three items and a 60 px middle text give x = 540 / 2 = 270,
                        // so that text is centered on 300.
                        float x = (cnt * (Width - 1 - g.MeasureString(text, boldFont).Width) / (items.Length - 1));
                        g.DrawString(text, boldFont, brush, x, y - boldFont.Height);
                    }
                }
            }
        }

        //引数xはpixelsである点に注意
        public string GetXValue(int x) {
            return GetHorizontal(x).ToString();
        }

        /// <summary>
        /// Zero span reads the pixel as a time in the sweep; otherwise it reads it as a frequency.
        /// With no Param the result is 0 Hz.
        /// </summary>
        protected virtual SiUnitBase GetHorizontal<T>(T x) where T : struct, IConvertible {
            if (null == _param)
                return new Hertz(0);
            if (_param.FreqSTAR != _param.FreqSTOP) {
                return new Hertz(GetFreq(x));
            }
            else {
                return new Second(GetTime(x));
            }
        }

        /// <summary>
        /// Example: 1 MHz, 1 GHz and ratio 0.5 give 500.5 MHz. Ratios outside 0…1 extrapolate
        /// beyond the range.
        /// </summary>
        protected decimal FromRangeAndRatioLiner<T>(T minimum, T maximum, T ratio) where T : struct, IConvertible {
            decimal min = minimum.ToDecimal(null);
            decimal max = maximum.ToDecimal(null);
            decimal rate = ratio.ToDecimal(null);
            return min + ((max - min) * rate);
        }

        /// <summary>
        /// Interpolates in log10 space: 1 MHz, 1 GHz and ratio 0.5 give 10^7.5 ≈ 31.6 MHz. A
        /// minimum of 0 or less has no logarithm, which is why GetFreq checks that the start is
        /// above 0.
        /// </summary>
        protected decimal FromRangeAndRatioLog<T>(T minimum, T maximum, T ratio) where T : struct, IConvertible {
            double min = minimum.ToDouble(null);
            double max = maximum.ToDouble(null);
            double rate = ratio.ToDouble(null);
            double logStart = Math.Log10(min);
            double logRange = Math.Log10(max) - logStart;

            double logResult = logStart + (logRange * rate);
            return (decimal)Math.Pow(10.0, logResult);
        }

        protected virtual decimal GetFreq<T>(T x) where T : struct, IConvertible {
            ISpectrumAnalyzerParameter p = _param;
            if (null == p) {
                return 0;
            }
            decimal ratio = GetHorizontalRatio(x);

            decimal xMin = p.FreqSTAR;
            decimal xMax = p.FreqSTOP;

            decimal freq;
            // The log mapping needs a start frequency above zero; otherwise a linear mapping is
            // used even when LogScale is on.
            if (LogScale && 0 < xMin) {
                freq = FromRangeAndRatioLog(xMin, xMax, ratio);
            }
            else {
                freq = FromRangeAndRatioLiner(xMin, xMax, ratio);
            }
            return freq;
        }

        /// <summary>
        /// Treats the pixel's ratio as a fraction of SWT.
        /// </summary>
        protected decimal GetTime<T>(T x) where T : struct, IConvertible {
            decimal ratio = GetHorizontalRatio(x);
            return (_param?.SWT ?? 0) * ratio;
        }

        protected decimal GetHorizontalRatio<T>(T x) where T : struct, IConvertible {
            Rectangle wave = GraphRectangle;
            decimal xValue = x.ToDecimal(null);
            // Uses control coordinates: pixel X maps to 0 and the rightmost graph pixel maps to 1.
            decimal ratio = (xValue - wave.X) / (wave.Width - 1);
            return ratio;
        }

        /// <summary>
        /// Takes a control-relative y, unlike LevelToY, which returns bitmap-relative y.
        /// </summary>
        protected decimal YtoLevel<T>(T y) where T : struct, IConvertible {
            Rectangle wave = GraphRectangle;
            decimal yValue = y.ToDecimal(null);
            decimal ratio = (yValue - wave.Y) / (wave.Height - 1);
            // Example: top 48 and height 239 give a ratio of 119 / 238 = 0.5 at y = 167, which is
            // Ref − 5 × Div. The result is in Param's unit, with no UnitOffset.
            return _ref - (_div * divisions * ratio);
        }

        protected virtual decimal LevelToY<T>(T level) where T : struct, IConvertible {
            if (0 == Div) {
                return 0;
            }
            // Example: Ref 0, Div 10 and a graph height of 239 map level −50 to ratio 0.5 and y
            // 119. Levels above Ref give negative y, and levels below the bottom fall outside the
            // bitmap.
            decimal ratio = (level.ToDecimal(null) - _ref) / (-Div * divisions);
            return (GraphRectangle.Height - 1) * ratio;
        }
        #endregion

        #region IList implement

        /// <summary>
        /// Traceのデータ(List)とそれに必要なパラメータを追加する
        /// </summary>
        /// <param name="item"></param>
        public virtual void Add(TraceParam item) {
            // Checks run in this order: null item, then missing Param, then length. Traces shorter
            // than PTS are accepted. Nothing repaints here, so the new trace appears on the next
            // paint.
            if (null == item) {
                throw new ArgumentNullException(nameof(item));
            }
            if (null == _param) {
                throw new CommonSaParamNullException();
            }
            if (_param.PTS < item.Trace.Length) {
                throw new SweepPointsDifferException();
            }
            traceParamList.Add(item);
        }

        /// <summary>
        /// Traceのデータ(List)とそれに必要なパラメータを追加する
        /// </summary>
        /// <param name="item"></param>
        public virtual void Add(string det, string mode, double[] trace) {
            // The TraceParam constructor first rejects empty det or mode and traces with fewer
            // than two samples.
            TraceParam item = new TraceParam(det, mode, trace);
            Add(item);
        }

        /// <summary>
        /// 指定した番目にあるTraceデータを削除する
        /// </summary>
        /// <param name="index"></param>
        public virtual void RemoveAt(int index) {
            // Later traces shift down one index, which changes their color, legend slot and
            // readout line.
            traceParamList.RemoveAt(index);
            Refresh();
            Refresh();
        }

        /// <summary>
        /// Traceのデータを削除する
        /// </summary>
        /// <param name="item"></param>
        public virtual bool Remove(TraceParam item) {
            // TraceParam does not override Equals, so only the same instance is removed.
            bool result = traceParamList.Remove(item);
            Refresh();
            return result;
        }

        /// <summary>
        /// Traceのデータを全て削除する。
        /// </summary>
        public virtual void Clear() {
            // Does not repaint; the empty graph shows on the next paint.
            traceParamList.Clear();
        }

        public virtual int Count() {
            return traceParamList.Count;
        }

        /// <summary>
        /// An index outside the list throws ArgumentOutOfRangeException.
        /// </summary>
        public TraceParam GetItem(int index) {
            return traceParamList?[index];
        }
        #endregion
    }
}
