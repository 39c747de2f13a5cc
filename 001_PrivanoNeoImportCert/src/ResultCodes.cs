namespace Privano.Neo.ImportCert
{
    /// <summary>
    /// リザルトコードです。
    /// </summary>
    public enum ResultCodes
    {
        /// <summary>
        /// 初期値
        /// </summary>
        None = 0,
        /// <summary>
        /// パラメータ
        /// </summary>
        Parameter = 1,
        /// <summary>
        /// オプション
        /// </summary>
        Option = 2,
        /// <summary>
        /// オプションの値
        /// </summary>
        OptionValue = 3
    }

    /// <summary>
    /// 終了コードです。
    /// </summary>
    public enum ReturnCodes
    {
        /// <summary>
        /// 正常終了を0とする
        /// </summary>
        Ok = 0,
        /// <summary>
        /// 失敗値として1を返す。
        /// </summary>
        Failure = 1,
        /// <summary>
        /// パラメータの誤り
        /// </summary>
        Parameter = 2
    }
}
