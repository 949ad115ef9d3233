/*
 * Finds concrete public classes in the dll files of a directory that implement ISpectrumAnalyzer,
 * and records each file and type name so an instance can be built later by reflection. It also
 * defines event argument types and SweepPointInfoCollection, a list of frequency and level pairs.
 * Create fills that list from a parameter set and a trace by spacing points evenly from the start
 * to the stop frequency. FindNearest and PeakSearch then query the list. FindNearest sorts the
 * collection itself, so callers see it in frequency order afterwards, while PeakSearch works on a
 * copy.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace SpectrumAnalyzerInterfaces {
    /// <summary>
    /// スペアナプラグインを表す。
    /// </summary>
    class SpectrumAnalyzerPlugin {
        /// <summary>
        /// クラスのあるファイルの位置を取得する。
        /// </summary>
        public string Location { get; private set; }

        /// <summary>
        /// クラスのパスを取得する。
        /// </summary>
        public string ClassPath { get; private set; }

        /// <summary>
        /// クラスのあるファイルの位置とクラスのパスを指定して、SpectrumAnalyzerPluginクラスのインスタンスを初期化する。
        /// </summary>
        /// <param name="location">クラスのあるファイルの位置</param>
        /// <param name="classPath">クラスのパス</param>
        private SpectrumAnalyzerPlugin(string location, string classPath) {
            Location = location;
            ClassPath = classPath;
        }

        public override string ToString() {
            // Returns only the last dot-separated segment of the full type name, so "A.B.Analyzer"
            // shows as "Analyzer".
            return ClassPath.Split('.').Last();
        }

        /// <summary>
        /// スペアナのインスタンスを生成する。
        /// </summary>
        /// <returns>生成されたスペアナのインスタンス</returns>
        public ISpectrumAnalyzer CreateInstance() {
            try {
                // The assembly is loaded again on every call. A null comes back when the type is
                // not found, when it does not implement ISpectrumAnalyzer, or when loading or
                // construction throws, so callers must check for null.
                return Assembly.LoadFrom(Location).CreateInstance(ClassPath) as ISpectrumAnalyzer;
            } catch {
                return null;
            }
        }

        /// <summary>
        /// 実行ファイルの存在するディレクトリからスペアナプラグインを検索する。
        /// </summary>
        /// <returns>SpectrumAnalyzerPluginクラスのオブジェクトを含むSpectrumAnalyzerPlugin型配列</returns>
        public static SpectrumAnalyzerPlugin[] Find() {
            // Searches the folder of the assembly that holds this class, which is not necessarily
            // the entry executable.
            return Find(System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location));
        }

        /// <summary>
        /// 指定したディレクトリからスペアナプラグインを検索する。
        /// </summary>
        /// <param name="directoryPath">検索するディレクトリパス</param>
        /// <returns>SpectrumAnalyzerPluginクラスのオブジェクトを含むSpectrumAnalyzerPlugin型配列</returns>
        public static SpectrumAnalyzerPlugin[] Find(string directoryPath) {
            var list = new List<SpectrumAnalyzerPlugin>();
            // Interfaces are matched by full name through GetInterface(string), not by type
            // identity.
            var type = typeof(ISpectrumAnalyzer).FullName;

            // A file that cannot be loaded, such as an unloadable dll or a type load failure, is
            // skipped and the search continues with the remaining files.
            try {
                // A missing or unreadable directory ends the search and yields an empty array.
                foreach (var file in Directory.GetFiles(directoryPath, "*.dll")) {
                    try {
                        foreach (var i in Assembly.LoadFrom(file).GetTypes()) {
                            // Interfaces and abstract classes cannot be instantiated, so only
                            // public concrete classes are kept.
                            if (i.IsClass && i.IsPublic && !i.IsAbstract) {
                                if (i.GetInterface(type) != null) {
                                    // One entry is added per matching type, so a single dll can
                                    // supply several plugins.
                                    list.Add(new SpectrumAnalyzerPlugin(file, i.FullName));
                                }
                            }
                        }
                    } catch {
                    }
                }
            } catch {
            }

            return list.ToArray();
        }
    }

    /// <summary>
    /// ピークサーチ実行イベントの引数。
    /// </summary>
    public class PeakSearchEventArgs : EventArgs {
        /// <summary>
        /// ピークサーチ対象トレース番号を取得する。
        /// </summary>
        public int TargetTraceNumber { get; internal set; }

        /// <summary>
        /// ピークサーチ件数を取得する。
        /// </summary>
        public int Count { get; internal set; }

        /// <summary>
        /// PeakSearchEventArgsクラスのインスタンスを初期化する。
        /// </summary>
        /// <param name="targetTraceNumber">ピークサーチ対象トレース番号</param>
        /// <param name="count">ピークサーチ件数</param>
        public PeakSearchEventArgs(int targetTraceNumber, int count) {
            TargetTraceNumber = targetTraceNumber;
            Count = count;
        }
    }

    /// <summary>
    /// Carries the trace number that marking switches to.
    /// </summary>
    public class ChangeMarkingTargetEventArgs {
        /// <summary>
        /// トレース番号を取得する。
        /// </summary>
        public int TraceNumber { get; internal set; }

        /// <summary>
        /// ChangeMarkingTargetEventArgsクラスのインスタンスを初期化する。
        /// </summary>
        /// <param name="traceNumber">トレース番号</param>
        public ChangeMarkingTargetEventArgs(int traceNumber) {
            TraceNumber = traceNumber;
        }
    }

    /// <summary>
    /// X軸スケール変更イベントの引数。
    /// </summary>
    public class ChangeXScaleEventArgs : EventArgs {
        /// <summary>
        /// _log and _liner are always kept as opposites; each setter writes both fields.
        /// </summary>
        private bool _log;

        /// <summary>
        /// Log軸表示を取得する。
        /// </summary>
        public bool Log {
            get => _log;
            // The value is stored in _log and its negation in _liner, so setting Log to true makes
            // Liner false.
            internal set => _liner = !(_log = value);
        }

        /// <summary>
        /// リニア軸表示を取得する。
        /// </summary>
        public bool Liner {
            get => _liner;
            internal set => _log = !(_liner = value);
        }
        /// <summary>
        /// The default is a linear axis; _log keeps its default of false, which is consistent with
        /// this.
        /// </summary>
        private bool _liner = true;

        public ChangeXScaleEventArgs() : base() {
        }
    }

    /// <summary>
    /// Y軸単位変更イベントの引数。
    /// </summary>
    public class ChangeYUnitEventArgs : EventArgs {
        /// <summary>
        /// Y軸の単位を取得する。
        /// </summary>
        public YUnitType Unit { get; internal set; }

        /// <summary>
        /// Unit keeps the default YUnitType value until it is set internally.
        /// </summary>
        public ChangeYUnitEventArgs() : base() {
        }
    }

    /// <summary>
    /// ピーク情報を表す構造体。
    /// </summary>
    public struct SweepPointInfo {
        /// <summary>
        /// 値が割り当てられていない状態のSweepPointInfo構造体を取得する。
        /// </summary>
        public static readonly SweepPointInfo Empty = new SweepPointInfo(0, 0);

        /// <summary>
        /// 未設定かどうかを取得する。
        /// </summary>
        public readonly bool IsEmpty => Frequency == 0 && Level == 0;

        /// <summary>
        /// 周波数（Hz単位）を取得又は設定する。
        /// </summary>
        public long Frequency { readonly get => frequency; set => frequency = value; }
        private long frequency;

        /// <summary>
        /// レベル（dBm単位）を取得又は設定する。
        /// </summary>
        public double Level { readonly get => level; set => level = value; }
        private double level;

        /// <summary>
        /// SweepPointInfo構造体のインスタンスを初期化する。
        /// </summary>
        public SweepPointInfo() {
            // A point at 0 Hz and 0 dBm equals Empty, so IsEmpty also reports such a real point as
            // unset.
            frequency = 0;
            level = 0;
        }

        /// <summary>
        /// 周波数とレベルを指定して、SweepPointInfo構造体のインスタンスを初期化する。
        /// </summary>
        /// <param name="frequency">周波数</param>
        /// <param name="level">レベル</param>
        public SweepPointInfo(long frequency, double level) {
            Frequency = frequency;
            Level = level;
        }
    }

    /// <summary>
    /// ピーク情報のコレクションを表すクラス。
    /// </summary>
    public class SweepPointInfoCollection : List<SweepPointInfo> {
        /// <summary>
        /// 検波方式を示す文字列を取得又は設定する。
        /// </summary>
        public string Det { get; set; } = string.Empty;

        /// <summary>
        /// モードを示す文字列
        /// </summary>
        public string Mode { get; set; } = string.Empty;

        /// <summary>
        /// 新しいインスタンスを初期化する。
        /// </summary>
        public SweepPointInfoCollection() : base() { }

        /// <summary>
        /// 指定したコレクションを使用して、新しいインスタンスを初期化する。
        /// </summary>
        public SweepPointInfoCollection(IEnumerable<SweepPointInfo> list) : base(list) { }

        /// <summary>
        /// ピーク情報を追加する。
        /// </summary>
        /// <param name="frequency">周波数</param>
        /// <param name="level">レベル</param>
        public void Add(long frequency, double level) {
            Add(new SweepPointInfo(frequency, level));
        }

        /// <summary>
        /// ピーク情報を追加する。
        /// </summary>
        /// <param name="items">周波数とレベルのペア</param>
        public void Add(params SweepPointInfo[] items) {
            AddRange(items);
        }

        /// <summary>
        /// 指定周波数に最も近いピーク情報を検索する。
        /// </summary>
        /// <param name="frequency">周波数</param>
        /// <returns>検索したピーク情報</returns>
        public SweepPointInfo FindNearest(double frequency) {
            // With no points Empty is returned, and with one point that point is returned whatever
            // its frequency.
            switch (Count) {
                case 0:
                    return SweepPointInfo.Empty;
                case 1:
                    return this[0];
            }

            // Sorting reorders this collection in place, and the walk below relies on ascending
            // frequency.
            SortByFrequency();

            // Targets at or beyond either end clamp to the first or last point.
            if (frequency <= this[0].Frequency) {
                return this[0];
            } else if (this[Count - 1].Frequency <= frequency) {
                return this[Count - 1];
            }

            var dif0 = double.MaxValue;
            // In frequency order the distance shrinks while approaching the target and grows after
            // passing it. The first growth therefore marks the previous point as the nearest one.
            for (var i = 0; i < Count; i++) {
                var dif1 = Math.Abs(frequency - this[i].Frequency);
                if (dif1 == 0) {
                    return this[i];
                } else if (dif1 <= dif0) {
                    dif0 = dif1;
                } else if (0 < i) {
                    // For points 100, 200 and 300 with target 190, the distances are 90, 10 and
                    // 110, so the point at 200 is returned.
                    return this[i - 1];
                } else {
                    break;
                }
            }

            return SweepPointInfo.Empty;
        }

        /// <summary>
        /// ピーク情報を検索する。
        /// </summary>
        /// <param name="count">件数</param>
        /// <returns>検索したピーク情報</returns>
        public SweepPointInfoCollection PeakSearch(int count) {
            // An empty source gives a new empty collection rather than null.
            switch (Count) {
                case 0:
                    return new SweepPointInfoCollection();
            }

            List<SweepPointInfo> list;
            // Copying keeps this collection's own order unchanged.
            list = new List<SweepPointInfo>(this);

            // Sorts by level, highest first, using only the sign of the difference.
            list.Sort((a, b) => {
                var dif = b.Level - a.Level;
                if (dif < 0) return -1;
                if (0 < dif) return 1;
                return 0;
            });

            // The count is capped at the number of points: asking for 5 out of 3 returns 3. A
            // negative count makes GetRange throw.
            if (list.Count < count) count = list.Count;

            var range = list.GetRange(0, count);
            // The result keeps Det and Mode empty; they are not copied from the source.
            var result = new SweepPointInfoCollection();
            foreach (var item in range) result.Add(item);

            return result;
        }

        private void SortByFrequency() {
            Sort((a, b) => {
                // Only the sign of the long difference decides the order.
                var dif = a.Frequency - b.Frequency;
                if (dif < 0) return -1;
                if (0 < dif) return 1;
                return 0;
            });
        }

        public static SweepPointInfoCollection Create(ISpectrumAnalyzerParameter parameter, TraceParam spectrum) {
            var list = new SweepPointInfoCollection {
                Det = spectrum.Det,
                Mode = spectrum.Mode
            };

            // The start and stop frequencies become doubles so the spacing keeps its fraction.
            var f0 = (double)parameter.FreqSTAR;
            var f1 = (double)parameter.FreqSTOP;
            var pts = (int)parameter.PTS;
            // PTS points span PTS-1 intervals. For example, start 1000, stop 2000 and PTS 11 give
            // a spacing of 100, so point i sits at 1000+100i.
            var dif = (f1 - f0) / (pts - 1);

            // The number of points comes from the trace length, not from PTS.
            for (var i = 0; i < spectrum.Trace.Length; i++) {
                var f = f0 + i * dif;
                // The frequency is truncated to a whole hertz when stored.
                list.Add((long)f, spectrum.Trace[i]);
            }

            return list;
        }
    }
}
