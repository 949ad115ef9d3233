using System.Threading.Tasks;

namespace SpectrumAnalyzerInterfaces {
    /// <summary>
    /// The device contract used by the display: value limits, available setting names, connection
    /// and sweep control, and reading trace data.
    /// </summary>
    public interface ISpectrumAnalyzer {
        int MaxTraces { get; }

        /// <summary>
        /// Scan最低周波数
        /// </summary>
        decimal MinimumFreq { get; }

        /// <summary>
        /// Scan上限周波数
        /// </summary>
        decimal MaximumFreq { get; }

        /// <summary>
        /// 最小リファレンスレベル
        /// </summary>
        decimal MinimumRef { get; }

        /// <summary>
        /// 最大リファレンスレベル
        /// </summary>
        decimal MaximumRef { get; }

        /// <summary>
        /// 最小ATT
        /// </summary>
        decimal MinimumATT { get; }

        /// <summary>
        /// 最大ATT
        /// </summary>
        decimal MaximumATT { get; }

        /// <summary>
        /// 最小分解能
        /// </summary>
        decimal MinimumRBW { get; }

        /// <summary>
        /// 最大分解能
        /// </summary>
        decimal MaximumRBW { get; }

        /// <summary>
        /// 最小ビデオ帯域幅
        /// </summary>
        decimal MinimumVBW { get; }

        /// <summary>
        /// 最大ビデオ帯域幅
        /// </summary>
        decimal MaximumVBW { get; }

        /// <summary>
        /// 最小掃引時間
        /// </summary>
        decimal MinimumSWT { get; }

        /// <summary>
        /// 最大掃引時間
        /// </summary>
        decimal MaximumSWT { get; }

        /// <summary>
        /// 最少データポイント数
        /// </summary>
        decimal MinimumPTS { get; }

        /// <summary>
        /// 最大データポイント数
        /// </summary>
        decimal MaximumPTS { get; }

        /// <summary>
        /// 最大掃引回数
        /// </summary>
        decimal MaximumCNT { get; }

        /// <summary>
        /// 使用可能なCOUPLE(オートモード)名
        /// </summary>
        string[] COUPLENames { get; }

        /// <summary>
        /// 使用可能なPREAMP名
        /// </summary>
        string[] PREAMPNames { get; }

        /// <summary>
        /// 使用可能なDET名
        /// </summary>
        string[] DETNames { get; }

        /// <summary>
        /// 使用可能なMODE名
        /// </summary>
        string[] MODENames { get; }

        /// <summary>
        /// このSAのモデル名
        /// </summary>
        string Name { get; }

        /// <summary>
        /// スペアナとのやり取りのログ
        /// </summary>
        string Log { get; set; }

        /// <summary>
        /// スペアナのデバイスが開いているかどうか
        /// </summary>
        bool IsOpen { get; }

        /// <summary>
        /// スペアナのデバイスを開く
        /// </summary>
        /// <param name="connectionString"></param>
        void Open(string connectionString);

        /// <summary>
        /// スペアナのデバイスを閉じる
        /// </summary>
        void Close();
        /// <summary>
        /// 初期化する。
        /// </summary>
        void Preset();
        /// <summary>
        /// パラメータをスペアナに設定する
        /// </summary>
        /// <param name="p"></param>
        void SetParameters(ref ISpectrumAnalyzerParameter p);
        /// <summary>
        /// スペアナからパラメータを取得する
        /// </summary>
        /// <param name="p"></param>
        void GetParameters(ref ISpectrumAnalyzerParameter p);
        /// <summary>
        /// 連続スイープを設定する
        /// </summary>
        /// <param name="value"></param>
        void SetContinuous(bool value);
        /// <summary>
        /// スペアナの計測を中断する
        /// </summary>
        void Abort();
        /// <summary>
        /// SAをスイープさせる
        /// </summary>
        void SweepStart();
        /// <summary>
        /// スペアナのスイープが完了したかどうか確認する
        /// </summary>
        /// <returns>完了した場合はtrue, 完了していない場合はfalse</returns>
        bool IsSwept();
        /// <summary>
        /// スペアナのスイープが完了するまで待つ
        /// </summary>
        /// <param name="timeout">タイムアウト秒数。</param>
        void WaitSweptSync(int timeout = 0);

        /// <summary>
        /// スペアナをスイープさせて、完了を待つ
        /// </summary>
        /// <param name="timeout"></param>
        void SweepAndWaitSweptSync(int timeout = 0);

        /// <summary>
        /// Asynchronous form of sweeping and waiting.
        /// </summary>
        Task SweepAsync(int timeout);

        /// <summary>
        /// trace上のデータを読み取って、double列にして返す
        /// </summary>
        /// <param name="trace">どのTRACEから取るか</param>
        /// <returns>array of double</returns>
        double[] GetTraceAsDoubleArray(int trace);

        /// <summary>
        /// trace上のデータをまとめて読み取って、float列にしてstring化する
        /// </summary>
        /// <param name="trace">どのTRACEから取るか</param>
        /// <returns>float values,coma separated</returns>
        string GetTraceAsString(int trace);
    }
}
