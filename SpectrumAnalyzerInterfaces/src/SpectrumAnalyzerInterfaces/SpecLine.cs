/*
 * SpecPoint is one frequency and level pair, and SpecLine is a named spectrum of such points whose
 * levels all share one unit. The unit is stored as YUnitType but exposed as a string. Setting it
 * parses through YUnit.ParseOrDefault and reading it returns the enum name, so the text read back
 * may differ from the text written. Points are appended in the order given, with no sorting or
 * duplicate check.
 */
using System.Collections.Generic;
using System.Linq;

namespace SpectrumAnalyzerInterfaces
{
    /// <summary>座標を保持する構造体
    /// </summary>
    public struct SpecPoint
    {
        #region Properties
        /// <summary>X座標の値 [Hz]
        /// </summary>
        public double Frequency { readonly get => _frequency; set => _frequency = value; }
        /// <summary>
        /// Field initializers in a struct need the explicit parameterless constructor.
        /// </summary>
        private double _frequency = 0;

        /// <summary>Y座標の値 [単位はリスト側が保持]
        /// </summary>
        public double Level { readonly get => _level; set => _level = value; }
        private double _level = 0;
        #endregion

        #region Constructors
        /// <summary>構造体のインスタンスを生成する
        /// </summary>
        public SpecPoint()
        {

        }

        /// <summary>メンバに値をセットして構造体を生成する
        /// </summary>
        /// <param name="frequency">X座標の値 [Hz]</param>
        /// <param name="level">Y座標の値 [単位はリスト側が保持]</param>
        public SpecPoint(double frequency, double level)
        {
            Frequency = frequency;
            Level = level;
        }
        #endregion
    }

    /// <summary>スペクトラムを保持するクラス
    /// </summary>
    public class SpecLine
    {
        #region Properties
        /// <summary>スペクトラムの名前
        /// </summary>
        public string Name { get; set; } = null;

        /// <summary>スペクトラムの単位
        /// </summary>
        public string Unit
        {
            get
            {
                return unit.ToString();
            }
            set
            {
                // The constructor passes null here when no unit is given. The dBm initializer is
                // then replaced by whatever ParseOrDefault returns.
                unit = YUnit.ParseOrDefault(value);
            }
        }
        private YUnitType unit = YUnitType.dBm;

        /// <summary>座標のリスト
        /// </summary>
        public List<SpecPoint> Points { get; set; } = new List<SpecPoint>();
        #endregion

        #region Constructors
        /// <summary>インスタンスを生成する
        /// </summary>
        public SpecLine()
        {

        }

        /// <summary>コンストラクタ
        /// </summary>
        /// <param name="name">スペクトラムの名前</param>
        /// <param name="unit">スペクトラムの単位</param>
        /// <param name="collection">座標のリストに格納するコレクション</param>
        public SpecLine(string name, string? unit = null, IEnumerable<SpecPoint>? collection = null)
        {
            Name = name;
            Unit = unit;
            // Count() enumerates the sequence, and AddRange enumerates it again, so a lazily built
            // sequence runs twice. An empty sequence adds nothing.
            if (collection != null && 0 < collection.Count())
            {
                Points.AddRange(collection);
            }
        }
        #endregion

        #region Method
        /// <summary>座標を追加する
        /// </summary>
        /// <param name="frequency">周波数 [Hz]</param>
        /// <param name="level">信号レベル [単位は構造体側が保持]</param>
        public void Add(double frequency, double level)
        {
            Points.Add(new SpecPoint(frequency, level));
        }

        /// <summary>
        /// Returns the stored enum directly, avoiding the string round trip of Unit.
        /// </summary>
        public YUnitType GetUnitType()
        {
            return unit;
        }
        #endregion
    }
}
