/*
 * Parses and validates the tool's command-line arguments into static state that the import step
 * reads. Analyze turns the arguments into pairs of option name and value in the private _options
 * table. CheckMainOptions then sets Store from the Store entry. CheckSubOptions sets CertFile,
 * requires Store to be set and requires the named file to exist, so the three methods must run in
 * that order. Every rejection is an ImportCertException that carries a ResultCodes value and a
 * resource message, and Help prints the embedded help text.
 */
namespace Privano.Neo.ImportCert
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Resources;

    /// <summary>
    /// パラメータの判定に使用するクラスです。
    /// </summary>
    public class Parameters
    {
        /// <summary>
        /// オプション指定のパラメータです。
        /// </summary>
        public enum Options
        {
            /// <summary>
            ///  オプション
            /// </summary>
            Store,
            /// <summary>
            /// オプション
            /// </summary>
            Location,
            /// <summary>
            /// オプション
            /// </summary>
            CertFile
        }

        /// <summary>
        /// インスタンスです。
        /// </summary>
        private static Parameters _instance = new Parameters();

        /// <summary>
        /// パース結果を格納する
        /// </summary>
        public enum ParseResult
        {
            /// <summary>
            /// 正常終了
            /// </summary>
            Success,
            /// <summary>
            /// ヘルプ表示
            /// </summary>
            Help,
            /// <summary>
            /// 異常終了
            /// </summary>
            Fail,
        }

        /// <summary>
        /// ストアキー名です。
        /// </summary>
        public enum StoreValues
        {
            /// <summary>
            /// ストア名
            /// </summary>
            Root,
            /// <summary>
            /// ストア名
            /// </summary>
            CertificateAuthority,
            /// <summary>
            /// ストア名
            /// </summary>
            none,
        }

        /// <summary>
        /// ストアキーの値です。
        /// </summary>
        public static StoreValues Store { get; private set; }

        /// <summary>
        /// 証明書ファイルキーの値です。
        /// </summary>
        public static string CertFile { get; private set; }

        /// <summary>
        /// パース結果です。
        /// </summary>
        private static Dictionary<string, string> _options;

        /// <summary>
        /// コンストラクタです。
        /// </summary>
        private Parameters()
        {
            // Runs once, when the static _instance field is initialized, so Store starts at none
            // and CertFile starts empty; Analyze does not reset these two properties.
            Store = Parameters.StoreValues.none;
            CertFile = string.Empty;
            _options = null;
        }

        /// <summary>
        /// 引数がオプション名に一致すれば、そのオプション名を返します。
        /// </summary>
        /// <param name="arg">引数</param>
        /// <returns>一致したオプション名。一致しなければ空文字列です。</returns>
        private static string checkOptionContains(string arg)
        {
            var result = string.Empty;
            foreach (var option in Enum.GetNames(typeof(Options)))
            {
                // Matching ignores case and drops only the first character, so -store and -STORE
                // both match Store while --Store does not; the enum's own spelling is returned, so
                // later lookups through Options.Store.ToString() find the entry.
                if (arg.Length > 1 && arg.Substring(1).ToUpper().Equals(option.ToUpper()))
                {
                    result = option;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// ヘルプ文書をコンソール出力します。
        /// </summary>
        public static void Help()
        {
            // The help resource is found in two steps: the HelpFilePath resource string gives a
            // file name, and GetStreamOfResources opens the embedded resource of that name.
            var name = Utility.GetIndexValue("HelpFilePath");
            using (Stream stream = Utility.GetStreamOfResources(name))
            {
                using (StreamReader sr = new StreamReader(stream))
                {
                    Console.Write(sr.ReadToEnd());
                }
            }
        }

        /// <summary>
        /// パラメータを判定します。
        /// </summary>
        /// <param name="args">コマンドライン引数</param>
        public static void Analyze(string[] args)
        {
            // A new table is built on each call, so results from an earlier call are dropped.
            _options = new Dictionary<string, string>();
            // When empty, the next argument must be an option name; otherwise the next argument is
            // the value of that option.
            var tempBeforeOption = string.Empty;
            if (args.Length < 1)
            {
                throw new ImportCertException(ResultCodes.Parameter, Resources.Statements.ArgumentNotSet);
            }

            // For example, -Store root -CertFile a.cer yields Store=root and CertFile=a.cer.
            foreach (string arg in args)
            {
                if (tempBeforeOption.Equals(string.Empty))
                {
                    // An argument of one character, such as - alone, cannot name an option and is
                    // rejected.
                    if (arg.Length <= 1)
                    {
                        throw new ImportCertException(ResultCodes.Parameter, Resources.Statements.OptionDuplicated);
                    }

                    if (arg.Substring(0, 1).Equals("-"))
                    {
                        tempBeforeOption = checkOptionContains(arg);
                        if (tempBeforeOption.Equals(string.Empty))
                        {
                            throw new ImportCertException(ResultCodes.Parameter, Resources.Statements.OptionDuplicated);
                        }

                        // Each option may appear only once; -Store root -Store root fails with
                        // OptionRepeated.
                        if (_options.Keys.Contains(tempBeforeOption))
                        {
                            throw new ImportCertException(ResultCodes.Parameter, Resources.Statements.OptionRepeated);
                        }

                        // The empty value is a placeholder that stays if the option is the last
                        // argument, and the checks reject it later; for example, a trailing
                        // -CertFile ends in CertFileNotSpecified.
                        _options.Add(tempBeforeOption, string.Empty);
                    }
                    else
                    {
                        // A bare value where an option name is expected, as in root -Store, is
                        // rejected.
                        throw new ImportCertException(ResultCodes.Parameter, Resources.Statements.OptionDuplicated);
                    }
                }
                else
                {
                    // A value that itself reads as an option name, as in -Store -CertFile, means
                    // the previous option got no value.
                    if (!checkOptionContains(arg).Equals(string.Empty))
                    {
                        throw new ImportCertException(ResultCodes.Parameter, Resources.Statements.OptionNotSpecified);
                    }

                    // Remove and Add together replace the placeholder with the value, and the
                    // parser then expects an option name again.
                    _options.Remove(tempBeforeOption);
                    _options.Add(tempBeforeOption, arg);
                    tempBeforeOption = string.Empty;
                }
            }
        }

        /// <summary>
        /// ストアオプションを判定します。
        /// </summary>
        public static void CheckMainOptions()
        {
            var tempValue = string.Empty;

            foreach (var key in _options.Keys)
            {
                if (_options.TryGetValue(key, out tempValue).Equals(false))
                {
                    throw new ImportCertException(ResultCodes.Parameter, Resources.Statements.OptionNotSpecified);
                }

                // Only the Store entry is examined here; Location and CertFile entries are left
                // for later.
                if (key.Equals(Parameters.Options.Store.ToString()))
                {
                    // The comparison ignores case, so Root and ROOT both select StoreValues.Root;
                    // any other value, including an empty placeholder, raises StoreNotSpecified.
                    if (tempValue.ToLower().Equals("root"))
                    {
                        Store = Parameters.StoreValues.Root;
                    }
                    else if (tempValue.ToLower().Equals("certificateauthority"))
                    {
                        Store = Parameters.StoreValues.CertificateAuthority;
                    }
                    else
                    {
                        throw new ImportCertException(ResultCodes.Parameter, Resources.Statements.StoreNotSpecified);
                    }
                }
            }
        }

        /// <summary>
        /// 証明書ファイルオプションを判定します。
        /// </summary>
        public static void CheckSubOptions()
        {
            var tempValue = string.Empty;

            foreach (var key in _options.Keys)
            {
                if (_options.TryGetValue(key, out tempValue).Equals(false))
                {
                    throw new ImportCertException(ResultCodes.Parameter, Resources.Statements.OptionNotSpecified);
                }

                if (key.Equals(Options.CertFile.ToString()))
                {
                    if (tempValue.Equals(string.Empty))
                    {
                        throw new ImportCertException(ResultCodes.OptionValue, Resources.Statements.CertFileNotSpecified);
                    }

                    CertFile = tempValue;
                }
            }

            // Store stays none when no -Store option was given, so the call fails here even if the
            // certificate file is valid.
            if (Store.Equals(StoreValues.none))
            {
                throw new ImportCertException(ResultCodes.Parameter, Resources.Statements.StoreNotSpecified);
            }

            // CertFile is still empty when no -CertFile option was given, which leads to
            // CertFileNotSpecified in the else branch.
            if (!CertFile.Equals(string.Empty))
            {
                try
                {
                    var fi = new FileInfo(CertFile);
                    if (!fi.Exists)
                    {
                        throw new ImportCertException(ResultCodes.OptionValue, Resources.Statements.CertFileNotCorrect);
                    }
                }
                catch (Exception ex)
                {
                    // FileInfo can itself throw for a malformed path, and that exception is
                    // wrapped here; the not-found exception thrown inside the try is caught here
                    // as well and wrapped with the same code and message, so both cases surface as
                    // CertFileNotCorrect with code OptionValue.
                    throw new ImportCertException(ResultCodes.OptionValue, Resources.Statements.CertFileNotCorrect, ex);
                }
            }
            else
            {
                throw new ImportCertException(ResultCodes.OptionValue, Resources.Statements.CertFileNotSpecified);
            }
        }
    }
}
