namespace Privano.Neo.ImportCert
{
    using System;

    /// <summary>
    /// 例外の管理クラスです。
    /// </summary>
    public class ImportCertException : Exception
    {
        /// <summary>
        /// 値を取得・設定します。
        /// </summary>
        public ResultCodes ResultCode { get; protected set; }

        /// <summary>
        /// コンストラクタです。
        /// </summary>
        public ImportCertException()
        {
            // None maps to exit code 0 in ConvertResultToReturn, so an exception built without a
            // code reports success when caught in Main.
            ResultCode = ResultCodes.None;
        }
        /// <summary>
        /// エラーコード・メッセージ・例外オブジェクトから初期化します。
        /// </summary>
        /// <param name="code">エラーコード</param>
        /// <param name="message">メッセージ</param>
        /// <param name="ex">例外</param>
        public ImportCertException(ResultCodes code, string message, Exception ex) : base(message, ex)
        {
            // Keeps the cause as InnerException while showing only this message in Main.
            ResultCode = code;
        }
        /// <summary>
        /// エラーコード・メッセージから初期化します。
        /// </summary>
        /// <param name="code">エラーコード</param>
        /// <param name="message">メッセージ</param>
        public ImportCertException(ResultCodes code, string message) : base(message) { ResultCode = code; }
        /// <summary>
        /// エラーコードから初期化します。
        /// </summary>
        /// <param name="code">エラーコード</param>
        public ImportCertException(ResultCodes code) : this(code, string.Empty) { }

        /// <summary>
        /// メッセージから初期化します。
        /// </summary>
        /// <param name="message">メッセージ</param>
        public ImportCertException(string message) : this(ResultCodes.None, message) { }
        /// <summary>
        /// エラーコードから初期化します。
        /// </summary>
        /// <param name="code">エラーコード</param>
        /// <param name="ex">例外</param>
        public ImportCertException(ResultCodes code, Exception ex) : this(code, string.Empty, ex) { }
        /// <summary>
        /// メッセージと例外オブジェクトから初期化します。
        /// </summary>
        /// <param name="message">メッセージ</param>
        /// <param name="ex">例外</param>
        public ImportCertException(string message, Exception ex) : this(ResultCodes.None, message, ex) { }
        /// <summary>
        /// 例外オブジェクトから初期化します。
        /// </summary>
        /// <param name="ex">例外</param>
        public ImportCertException(Exception ex) : this(ResultCodes.None, string.Empty, ex) { }
    }
}
