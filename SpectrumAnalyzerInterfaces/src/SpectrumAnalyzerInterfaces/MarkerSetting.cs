/*
 * MarkerInfo pairs a 1-based trace number with a frequency in Hz. MarkerInfoCollection is a list
 * of these that raises CollectionChanged after Add, AddRange, RemoveAt and Clear. It can also be
 * written to or read from a file through Json. These mutators hide the List members rather than
 * overriding them, so calls made through a List<MarkerInfo> reference, and Insert, Remove or the
 * indexer, raise no event.
 */
using System;
using System.Collections.Generic;

namespace SpectrumAnalyzerInterfaces
{
    /// <summary>トレース番号と周波数の組を保持する構造体
    /// </summary>
    public struct MarkerInfo
    {
        #region Property
        /// <summary>対象トレース番号(1～)
        /// </summary>
        public int TargetTraceNumber { readonly get => _targetTraceNumber; set => _targetTraceNumber = value; }
        private int _targetTraceNumber = 0;

        /// <summary>周波数 [Hz]
        /// </summary>
        public long Frequency { readonly get => _frequency; set => _frequency = value; }
        private long _frequency = 0;

        /// <summary>トレース番号のインデックス
        /// </summary>
        public readonly int TargetTraceIndex => TargetTraceNumber - 1;
        #endregion

        #region Constructors
        /// <summary>構造体を生成する
        /// </summary>
        public MarkerInfo()
        {

        }

        /// <summary>フィールドに値をセットして構造体を生成する
        /// </summary>
        /// <param name="targetTraceNumber">対象トレース番号(1～)</param>
        /// <param name="frequency">周波数 [Hz]</param>
        public MarkerInfo(int targetTraceNumber, long frequency)
        {
            TargetTraceNumber = targetTraceNumber;
            Frequency = frequency;
        }
        #endregion
    }

    /// <summary>トレース番号と周波数の組を保持するリストクラス
    /// </summary>
    public class MarkerInfoCollection : List<MarkerInfo>
    {
        #region Events
        public event EventHandler CollectionChanged;
        #endregion

        #region Method
        public new void Add(MarkerInfo item)
        {
            // base.Add is passed as a delegate, so the item is added before the event fires.
            RaiseEventHelper(base.Add, item);
        }

        public void Add(int targetTraceNumber, long frequency)
        {
            MarkerInfo m = new MarkerInfo(targetTraceNumber, frequency);
            // Struct equality compares both fields, so an identical trace and frequency pair is
            // added only once; a duplicate adds nothing and raises no event.
            if (IndexOf(m) < 0)
            {
                Add(new MarkerInfo(targetTraceNumber, frequency));
            }
        }

        public new void AddRange(IEnumerable<MarkerInfo> collection)
        {
            RaiseEventHelper(base.AddRange, collection);
        }

        public new void RemoveAt(int index)
        {
            RaiseEventHelper(base.RemoveAt, index);
        }

        public new void Clear()
        {
            RaiseEventHelper(base.Clear);
        }

        public bool Export(string filePath)
        {
            return Json.TryWrite(filePath, this);
        }

        /// <summary>
        /// If the file cannot be read, returns a new empty collection rather than null. The result
        /// carries no event subscribers.
        /// </summary>
        public static MarkerInfoCollection Import(string filePath)
        {
            if (Json.TryRead(filePath, out MarkerInfoCollection temp))
            {
                return temp;
            }
            else
            {
                return new MarkerInfoCollection();
            }
        }
        #endregion

        #region Internal event invokers
        protected virtual void OnCollectionChanged(EventArgs e)
        {
            CollectionChanged?.Invoke(this, e);
        }
        #endregion

        #region Private methods
        /// <summary>
        /// Runs the list operation through DynamicInvoke and then raises the event. If the
        /// operation throws, the exception arrives wrapped in TargetInvocationException and no
        /// event is raised. For example, RemoveAt(5) on a three-item list surfaces an
        /// ArgumentOutOfRangeException inside that wrapper.
        /// </summary>
        private object RaiseEventHelper(Delegate? method, params object?[]? args)
        {
            // 要素を操作する
            var ret = method?.DynamicInvoke(args);
            // イベントを発生させる
            OnCollectionChanged(EventArgs.Empty);
            // 返り値を返す
            return ret;
        }
        #endregion
    }
}
