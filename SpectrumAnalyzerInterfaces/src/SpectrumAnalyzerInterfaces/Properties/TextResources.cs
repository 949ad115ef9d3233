/*
 * Gives typed access to localized menu and command strings that are embedded in this assembly as
 * the TextResources resource set. Each static property looks up a fixed key through one shared
 * ResourceManager, which is created on first use. Lookups pass the Culture override, and when that
 * is null ResourceManager falls back to the calling thread's CurrentUICulture.
 */
namespace SpectrumAnalyzerInterfaces.Properties {
    /// <summary>
    ///   ローカライズされた文字列などを検索するための、厳密に型指定されたリソース クラスです。
    /// </summary>
    // このクラスは StronglyTypedResourceBuilder クラスが ResGen
    // または Visual Studio のようなツールを使用して自動生成されました。
    // メンバーを追加または削除するには、.ResX ファイルを編集して、/str オプションを指定して ResGen
    // を実行し直すか、または VS プロジェクトをビルドし直します。
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class TextResources {
        
        /// <summary>
        /// Cached manager, built lazily by the ResourceManager getter and reused by every string
        /// property.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;
        
        /// <summary>
        /// Null by default, which makes GetString use the current thread's UI culture; setting a
        /// culture fixes all later lookups to it.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal TextResources() {
        }
        
        /// <summary>
        ///   このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                // Created only on the first call, so the cost of loading the resource set is paid
                // once.
                if ((resourceMan == null)) {
                    // The base name must match the manifest name of the embedded .resources file,
                    // or every lookup below fails to find its resources.
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("SpectrumAnalyzerInterfaces.Properties.TextResources", typeof(TextResources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   厳密に型指定されたこのリソース クラスを使用して、すべての検索リソースの現在のスレッドの CurrentUICulture
        ///   プロパティをオーバーライドします。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            // Applies to every property read after the assignment; strings already fetched keep
            // their old language.
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   About のようなローカライズされた文字列を検索します。
        /// </summary>
        public static string About {
            get {
                // GetString returns null when the key is absent from the chosen culture and all of
                // its fallback cultures, so callers may receive null.
                return ResourceManager.GetString("About", resourceCulture);
            }
        }
        
        /// <summary>
        ///   CopyToClipboard のようなローカライズされた文字列を検索します。
        /// </summary>
        public static string CopyToClipboard {
            get {
                // Same lookup pattern as About, using the key "CopyToClipboard".
                return ResourceManager.GetString("CopyToClipboard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   DockBottom のようなローカライズされた文字列を検索します。
        /// </summary>
        public static string DockBottom {
            get {
                // Looks up the "DockBottom" key through the same shared manager and culture.
                return ResourceManager.GetString("DockBottom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   DockRight のようなローカライズされた文字列を検索します。
        /// </summary>
        public static string DockRight {
            get {
                return ResourceManager.GetString("DockRight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Exit のようなローカライズされた文字列を検索します。
        /// </summary>
        public static string Exit {
            get {
                return ResourceManager.GetString("Exit", resourceCulture);
            }
        }
        
        /// <summary>
        ///   File のようなローカライズされた文字列を検索します。
        /// </summary>
        public static string File {
            get {
                // Looks up the "File" key; the property name differs from System.IO.File, so refer
                // to it qualified when both are in scope.
                return ResourceManager.GetString("File", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Image のようなローカライズされた文字列を検索します。
        /// </summary>
        public static string Image {
            get {
                return ResourceManager.GetString("Image", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Open のようなローカライズされた文字列を検索します。
        /// </summary>
        public static string Open {
            get {
                return ResourceManager.GetString("Open", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Save のようなローカライズされた文字列を検索します。
        /// </summary>
        public static string Save {
            get {
                return ResourceManager.GetString("Save", resourceCulture);
            }
        }
        
        /// <summary>
        ///   SaveAs のようなローカライズされた文字列を検索します。
        /// </summary>
        public static string SaveAs {
            get {
                // Looks up the "SaveAs" key, the last string this class exposes.
                return ResourceManager.GetString("SaveAs", resourceCulture);
            }
        }
    }
}
