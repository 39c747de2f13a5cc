namespace Privano.Neo.ImportCert
{
    using System.Diagnostics;
    using System.IO;
    using System.Reflection;
    using System.Resources;
 

    /// <summary>
    /// 証明書インポートツールのユーティリティを実装します。
    /// </summary>
    public class Utility
    {
        /// <summary>
        /// Maps internal result codes to process exit codes: None gives 0, and every parameter or
        /// option error gives 2.
        /// </summary>
        public static ReturnCodes ConvertResultToReturn(ResultCodes code)
        {
            switch (code)
            {
                case ResultCodes.None:
                    return ReturnCodes.Ok;
                case ResultCodes.Parameter:
                    return ReturnCodes.Parameter;
                case ResultCodes.Option:
                    return ReturnCodes.Parameter;
                case ResultCodes.OptionValue:
                    return ReturnCodes.Parameter;
                // Any code added to ResultCodes later falls here and exits as 0 unless a case is
                // added for it.
                default:
                    return ReturnCodes.Ok;
            }
        }
        /// <summary>
        /// ネームスペースを取得します。
        /// </summary>
        /// <returns>
        /// ネームスペースを返します。
        /// </returns>
        public static string GetNamespace()
        {
            // Frame 0 is this method, so the result is the namespace of Utility, which the
            // resource path in GetStreamOfResources depends on.
            return new StackTrace().GetFrame(0).GetMethod().DeclaringType.Namespace;
        }

        /// <summary>
        /// リソース文字列を返します。
        /// </summary>
        /// <param name="name">リソースラベル</param>
        /// <returns>
        /// リソース文字列を返します。
        /// </returns>
        public static string GetIndexValue(string name)
        {
            return Resources.Statements.ResourceManager.GetString(name);
        }

        /// <summary>
        /// 埋め込みリソースのストリームを取得します。
        /// </summary>
        /// <param name="name">リソース名</param>
        /// <returns>リソースのストリームを返します。</returns>
        public static Stream GetStreamOfResources(string name)
        {
            // Embedded resource names are built as namespace, "Resources" and the name, for
            // example "Privano.Neo.ImportCert.Resources." followed by the file name.
            string path = string.Format("{0}.Resources.{1}", GetNamespace(), name);
            // Returns null when no resource has that name; Help would then fail when it builds the
            // StreamReader.
            return Assembly.GetExecutingAssembly().GetManifestResourceStream(path);
        }
    }
}
