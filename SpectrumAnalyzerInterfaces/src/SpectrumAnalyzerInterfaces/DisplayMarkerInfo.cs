/*
 * Builds the rows shown for markers. For each marker, the code searches the spectrum its trace
 * points to for the sweep point nearest the marker's frequency. That point's frequency and level
 * are then formatted as text. DisplayMarkerInfo holds one row, and
 * DisplayMarkerInfoCollection.Create builds the list from a MarkerInfoCollection, a list of
 * spectra indexed by trace, and a level formatter supplied by the caller. Row IDs come from each
 * marker's position in the input, so a skipped marker leaves a gap in the IDs.
 */
using System;
using System.Collections.Generic;

namespace SpectrumAnalyzerInterfaces
{
    /// <summary>マーカーの表示に使う構造体
    /// </summary>
    public struct DisplayMarkerInfo
    {
        #region Propertie
        /// <summary>マーカーのID
        /// </summary>
        public int ID { readonly get => _id; set => _id = value; }
        /// <summary>
        /// Field initializers in a struct need the explicit parameterless constructor below; `new
        /// DisplayMarkerInfo()` runs them, but `default` does not.
        /// </summary>
        private int _id = 0;

        /// <summary>対象トレース番号(1～)
        /// </summary>
        public int TargetTraceNumber { readonly get => _targetTraceNumber; set => _targetTraceNumber = value; }
        private int _targetTraceNumber = 0;

        /// <summary>周波数の表示に使う文字列
        /// </summary>
        public string Frequency { readonly get => _frequency; set => _frequency = value; }
        /// <summary>
        /// Stays null until set, including after the parameterless constructor.
        /// </summary>
        private string? _frequency = null;

        /// <summary>レベルの表示に使う文字列
        /// </summary>
        public string Level { readonly get => _level; set => _level = value; }
        private string? _level = null;
        #endregion

        #region Constructors
        /// <summary>構造体を生成する
        /// </summary>
        public DisplayMarkerInfo()
        {

        }

        /// <summary>フィールドに値をセットして構造体を生成する
        /// </summary>
        /// <param name="id">マーカーのID</param>
        /// <param name="targetTraceNumber">対象トレース番号(1～)</param>
        /// <param name="frequency">周波数の表示に使う文字列</param>
        /// <param name="level">レベルの表示に使う文字列</param>
        public DisplayMarkerInfo(int id, int targetTraceNumber, string frequency, string level)
        {
            ID = id;
            TargetTraceNumber = targetTraceNumber;
            Frequency = frequency;
            Level = level;
        }
        #endregion
    }

    /// <summary>マーカーの表示に使う構造体のコレクション
    /// </summary>
    public class DisplayMarkerInfoCollection : List<DisplayMarkerInfo>
    {
        #region Static methods
        /// <summary>コレクションを作る
        /// </summary>
        public static DisplayMarkerInfoCollection Create(MarkerInfoCollection? markers, List<SweepPointInfoCollection>? spectrums, Func<double, string>? converter)
        {
            // Starts empty and is returned empty whenever the markers, spectra or converter are
            // missing.
            DisplayMarkerInfoCollection result = new DisplayMarkerInfoCollection();

            // データがなければ処理しない
            if (0 < (markers?.Count ?? 0))
            {
                // Spectra and converter are both required; with either one missing, no rows are
                // produced even if markers exist.
                if (0 < (spectrums?.Count ?? 0) && converter != null)
                {
                    // i is the marker's position, so the row ID is i + 1. A marker with
                    // TargetTraceNumber 2 has TargetTraceIndex 1 and reads spectrums[1]; if only
                    // one spectrum exists, that marker is skipped. A null spectrum entry, or a
                    // search that finds no point, also skips the marker. The frequency is cast to
                    // decimal and formatted through SIUnit.Hertz with "0.000". The level text
                    // comes from the caller's converter.
                    for (int i = 0; i < markers.Count; i++)
                    {
                        // マーカーの情報を取得
                        var marker = markers[i];
                        // マーカーが参照しているスペクトラムのインデックスを受け取る
                        var traceIndex = marker.TargetTraceIndex;
                        // スペクトラムのインデックスが範囲内であることを確かめる
                        if (0 <= traceIndex && traceIndex < spectrums.Count)
                        {
                            // スペクトラムを取得
                            var spectrum = spectrums[traceIndex];
                            // マーカーに値が近いポイントを取得
                            var point = spectrum?.FindNearest(marker.Frequency) ?? SweepPointInfo.Empty;
                            // ポイントが有効であるかチェック
                            if (!point.IsEmpty)
                            {
                                // ポイントから表示用データを生成しコレクションに追加
                                result.Add(new(i + 1, marker.TargetTraceNumber, new SIUnit.Hertz((decimal)point.Frequency).ToString("0.000"), converter(point.Level)));
                            }
                        }
                    }
                }
            }

            return result;
        }
        #endregion
    }
}
