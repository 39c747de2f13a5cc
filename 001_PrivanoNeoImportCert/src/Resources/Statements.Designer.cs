namespace Privano.Neo.ImportCert.Resources
{
    /// <summary>
    ///   ローカライズされた文字列などを検索するための、厳密に型指定されたリソース クラスです。
    /// </summary>
    // このクラスは StronglyTypedResourceBuilder クラスが ResGen
    // または Visual Studio のようなツールを使用して自動生成されました。
    // メンバーを追加または削除するには、.ResX ファイルを編集して、/str オプションと共に
    // ResGen を実行し直すか、または VS プロジェクトをビルドし直します。
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Statements {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Statements() {
        }
        
        /// <summary>
        ///   このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Privano.Neo.ImportCert.Resources.Statements", typeof(Statements).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   厳密に型指定されたこのリソース クラスを使用して、現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Argument is not set.\nPlease set arguments. に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string ArgumentNotSet {
            get {
                return ResourceManager.GetString("ArgumentNotSet", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Certificate file is not correct.\nPlease specify the correct file.\n \U01f603\U01f617... に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string CertFileNotCorrect {
            get {
                return ResourceManager.GetString("CertFileNotCorrect", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Certificate file is not specified.\nPlease set store location by -CertFile option. \U01f603... に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string CertFileNotSpecified {
            get {
                return ResourceManager.GetString("CertFileNotSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Help.txt に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string HelpFilePath {
            get {
                return ResourceManager.GetString("HelpFilePath", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Import normally ended! に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string ImportNormallyEnded {
            get {
                return ResourceManager.GetString("ImportNormallyEnded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Location option value is not specified.\nPlease set store location by -Location option.\n \U01f603\U01f617\U01f617... に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string LocationNotSpecified {
            get {
                return ResourceManager.GetString("LocationNotSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   OptionDuplicated に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string OptionDuplicated {
            get {
                return ResourceManager.GetString("OptionDuplicated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   OptionNotSpecified に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string OptionNotSpecified {
            get {
                return ResourceManager.GetString("OptionNotSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   OptionRepeated に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string OptionRepeated {
            get {
                return ResourceManager.GetString("OptionRepeated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   ExitCode に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string ShowExitCode {
            get {
                return ResourceManager.GetString("ShowExitCode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Store option value is not specified.\nPlease set store location by -Store option. \U01f603\U01f... に類似しているローカライズされた文字列を検索します。
        /// </summary>
        internal static string StoreNotSpecified {
            get {
                return ResourceManager.GetString("StoreNotSpecified", resourceCulture);
            }
        }
    }
}
