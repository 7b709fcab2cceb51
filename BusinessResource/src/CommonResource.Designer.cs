namespace BusinessResource.My.Resources {
    /// <summary>
    ///   指定された型を厳密に型指定したリソース クラス。文字列の検索などを行います。
    /// </summary>
    // このクラスは StronglyTypedResourceBuilder が ResGen
    // または Visual Studio のようなツールを使用して生成されました。
    //  メンバーを追加または削除するには、.ResX ファイルを編集して、/str オプションを指定して
    //  ResGen を実行し直すか、または VS プロジェクトをビルドし直します。
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class CommonResource {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal CommonResource() {
        }
        
        /// <summary>
        ///   このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("BusinessResource.CommonResource", typeof(CommonResource).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   厳密に型指定されたこのリソース クラスを使用して、すべての検索リソースに対し、
        ///   現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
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
        
        internal static string Acno {
            get {
                return ResourceManager.GetString("Acno", resourceCulture);
            }
        }
        
        internal static string Msg0001 {
            get {
                return ResourceManager.GetString("Msg0001", resourceCulture);
            }
        }
        
        internal static string Msg0002 {
            get {
                return ResourceManager.GetString("Msg0002", resourceCulture);
            }
        }
        
        internal static string Msg0003 {
            get {
                return ResourceManager.GetString("Msg0003", resourceCulture);
            }
        }
        
        internal static string Msg0004 {
            get {
                return ResourceManager.GetString("Msg0004", resourceCulture);
            }
        }
        
        internal static string Msg0005 {
            get {
                return ResourceManager.GetString("Msg0005", resourceCulture);
            }
        }
        
        internal static string Msg0006 {
            get {
                return ResourceManager.GetString("Msg0006", resourceCulture);
            }
        }
        
        internal static string Msg0007 {
            get {
                return ResourceManager.GetString("Msg0007", resourceCulture);
            }
        }
        
        internal static string Msg0008 {
            get {
                return ResourceManager.GetString("Msg0008", resourceCulture);
            }
        }
        
        internal static string Msg0009 {
            get {
                return ResourceManager.GetString("Msg0009", resourceCulture);
            }
        }
        
        internal static string Msg0010 {
            get {
                return ResourceManager.GetString("Msg0010", resourceCulture);
            }
        }
        
        internal static string Msg0011 {
            get {
                return ResourceManager.GetString("Msg0011", resourceCulture);
            }
        }
        
        internal static string Msg0012 {
            get {
                return ResourceManager.GetString("Msg0012", resourceCulture);
            }
        }
        
        internal static string Msg0013 {
            get {
                return ResourceManager.GetString("Msg0013", resourceCulture);
            }
        }
        
        internal static string Msg0014 {
            get {
                return ResourceManager.GetString("Msg0014", resourceCulture);
            }
        }
        
        internal static string Msg0015 {
            get {
                return ResourceManager.GetString("Msg0015", resourceCulture);
            }
        }
        
        internal static string Msg0016 {
            get {
                return ResourceManager.GetString("Msg0016", resourceCulture);
            }
        }
        
        internal static string Msg0017 {
            get {
                return ResourceManager.GetString("Msg0017", resourceCulture);
            }
        }
        
        internal static string Msg0018 {
            get {
                return ResourceManager.GetString("Msg0018", resourceCulture);
            }
        }
        
        internal static string Msg0019 {
            get {
                return ResourceManager.GetString("Msg0019", resourceCulture);
            }
        }
        
        internal static string Msg0020 {
            get {
                return ResourceManager.GetString("Msg0020", resourceCulture);
            }
        }
        
        internal static string Msg0021 {
            get {
                return ResourceManager.GetString("Msg0021", resourceCulture);
            }
        }
        
        internal static string Msg0022 {
            get {
                return ResourceManager.GetString("Msg0022", resourceCulture);
            }
        }
        
        internal static string Msg0023 {
            get {
                return ResourceManager.GetString("Msg0023", resourceCulture);
            }
        }
        
        internal static string Msg0024 {
            get {
                return ResourceManager.GetString("Msg0024", resourceCulture);
            }
        }
        
        internal static string Msg0025 {
            get {
                return ResourceManager.GetString("Msg0025", resourceCulture);
            }
        }
        
        internal static string Msg0026 {
            get {
                return ResourceManager.GetString("Msg0026", resourceCulture);
            }
        }
        
        internal static string Msg0027 {
            get {
                return ResourceManager.GetString("Msg0027", resourceCulture);
            }
        }
        
        internal static string Msg0028 {
            get {
                return ResourceManager.GetString("Msg0028", resourceCulture);
            }
        }
        
        internal static string Msg0029 {
            get {
                return ResourceManager.GetString("Msg0029", resourceCulture);
            }
        }
        
        internal static string Msg0030 {
            get {
                return ResourceManager.GetString("Msg0030", resourceCulture);
            }
        }
        
        internal static string Msg0031 {
            get {
                return ResourceManager.GetString("Msg0031", resourceCulture);
            }
        }
        
        internal static string Msg0032 {
            get {
                return ResourceManager.GetString("Msg0032", resourceCulture);
            }
        }
        
        internal static string Msg0033 {
            get {
                return ResourceManager.GetString("Msg0033", resourceCulture);
            }
        }
        
        internal static string Msg0034 {
            get {
                return ResourceManager.GetString("Msg0034", resourceCulture);
            }
        }
        
        internal static string Msg0035 {
            get {
                return ResourceManager.GetString("Msg0035", resourceCulture);
            }
        }
        
        internal static string Msg0036 {
            get {
                return ResourceManager.GetString("Msg0036", resourceCulture);
            }
        }
        
        internal static string Msg0037 {
            get {
                return ResourceManager.GetString("Msg0037", resourceCulture);
            }
        }
        
        internal static string Msg0038 {
            get {
                return ResourceManager.GetString("Msg0038", resourceCulture);
            }
        }
        
        internal static string Msg0039 {
            get {
                return ResourceManager.GetString("Msg0039", resourceCulture);
            }
        }
        
        internal static string Msg0040 {
            get {
                return ResourceManager.GetString("Msg0040", resourceCulture);
            }
        }
        
        internal static string Msg0041 {
            get {
                return ResourceManager.GetString("Msg0041", resourceCulture);
            }
        }
        
        internal static string Msg0042 {
            get {
                return ResourceManager.GetString("Msg0042", resourceCulture);
            }
        }
        
        internal static string Msg0043 {
            get {
                return ResourceManager.GetString("Msg0043", resourceCulture);
            }
        }
        
        internal static string Msg0044 {
            get {
                return ResourceManager.GetString("Msg0044", resourceCulture);
            }
        }
        
        internal static string Msg0045 {
            get {
                return ResourceManager.GetString("Msg0045", resourceCulture);
            }
        }
        
        internal static string Msg0046 {
            get {
                return ResourceManager.GetString("Msg0046", resourceCulture);
            }
        }
        
        internal static string Msg0047 {
            get {
                return ResourceManager.GetString("Msg0047", resourceCulture);
            }
        }
        
        internal static string Msg0048 {
            get {
                return ResourceManager.GetString("Msg0048", resourceCulture);
            }
        }
        
        internal static string Msg0049 {
            get {
                return ResourceManager.GetString("Msg0049", resourceCulture);
            }
        }
        
        internal static string Msg0050 {
            get {
                return ResourceManager.GetString("Msg0050", resourceCulture);
            }
        }
        
        internal static string Msg0051 {
            get {
                return ResourceManager.GetString("Msg0051", resourceCulture);
            }
        }
        
        internal static string Msg0052 {
            get {
                return ResourceManager.GetString("Msg0052", resourceCulture);
            }
        }
        
        internal static string Msg0053 {
            get {
                return ResourceManager.GetString("Msg0053", resourceCulture);
            }
        }
        
        internal static string Msg0054 {
            get {
                return ResourceManager.GetString("Msg0054", resourceCulture);
            }
        }
        
        internal static string Msg0055 {
            get {
                return ResourceManager.GetString("Msg0055", resourceCulture);
            }
        }
        
        internal static string Msg0056 {
            get {
                return ResourceManager.GetString("Msg0056", resourceCulture);
            }
        }
        
        internal static string Msg0057 {
            get {
                return ResourceManager.GetString("Msg0057", resourceCulture);
            }
        }
        
        internal static string Msg0058 {
            get {
                return ResourceManager.GetString("Msg0058", resourceCulture);
            }
        }
        
        internal static string Msg0059 {
            get {
                return ResourceManager.GetString("Msg0059", resourceCulture);
            }
        }
        
        internal static string Msg0060 {
            get {
                return ResourceManager.GetString("Msg0060", resourceCulture);
            }
        }
        
        internal static string Msg0061 {
            get {
                return ResourceManager.GetString("Msg0061", resourceCulture);
            }
        }
        
        internal static string Msg0062 {
            get {
                return ResourceManager.GetString("Msg0062", resourceCulture);
            }
        }
        
        internal static string Msg0063 {
            get {
                return ResourceManager.GetString("Msg0063", resourceCulture);
            }
        }
        
        internal static string Msg0064 {
            get {
                return ResourceManager.GetString("Msg0064", resourceCulture);
            }
        }
        
        internal static string Msg0065 {
            get {
                return ResourceManager.GetString("Msg0065", resourceCulture);
            }
        }
        
        internal static string Msg0066 {
            get {
                return ResourceManager.GetString("Msg0066", resourceCulture);
            }
        }
        
        internal static string Msg0067 {
            get {
                return ResourceManager.GetString("Msg0067", resourceCulture);
            }
        }
        
        internal static string Msg0068 {
            get {
                return ResourceManager.GetString("Msg0068", resourceCulture);
            }
        }
        
        internal static string Msg0069 {
            get {
                return ResourceManager.GetString("Msg0069", resourceCulture);
            }
        }
        
        internal static string Msg0070 {
            get {
                return ResourceManager.GetString("Msg0070", resourceCulture);
            }
        }
        
        internal static string Msg0071 {
            get {
                return ResourceManager.GetString("Msg0071", resourceCulture);
            }
        }
        
        internal static string Msg0072 {
            get {
                return ResourceManager.GetString("Msg0072", resourceCulture);
            }
        }
        
        internal static string Msg0073 {
            get {
                return ResourceManager.GetString("Msg0073", resourceCulture);
            }
        }
        
        internal static string Msg0074 {
            get {
                return ResourceManager.GetString("Msg0074", resourceCulture);
            }
        }
        
        internal static string Msg0075 {
            get {
                return ResourceManager.GetString("Msg0075", resourceCulture);
            }
        }
        
        internal static string Msg0076 {
            get {
                return ResourceManager.GetString("Msg0076", resourceCulture);
            }
        }
        
        internal static string Msg0077 {
            get {
                return ResourceManager.GetString("Msg0077", resourceCulture);
            }
        }
        
        internal static string Msg0078 {
            get {
                return ResourceManager.GetString("Msg0078", resourceCulture);
            }
        }
        
        internal static string Msg0079 {
            get {
                return ResourceManager.GetString("Msg0079", resourceCulture);
            }
        }
        
        internal static string Msg0080 {
            get {
                return ResourceManager.GetString("Msg0080", resourceCulture);
            }
        }
        
        internal static string Msg0081 {
            get {
                return ResourceManager.GetString("Msg0081", resourceCulture);
            }
        }
        
        internal static string Msg0082 {
            get {
                return ResourceManager.GetString("Msg0082", resourceCulture);
            }
        }
        
        internal static string Msg0083 {
            get {
                return ResourceManager.GetString("Msg0083", resourceCulture);
            }
        }
        
        internal static string Msg0084 {
            get {
                return ResourceManager.GetString("Msg0084", resourceCulture);
            }
        }
        
        internal static string Msg0085 {
            get {
                return ResourceManager.GetString("Msg0085", resourceCulture);
            }
        }
        
        internal static string Msg0086 {
            get {
                return ResourceManager.GetString("Msg0086", resourceCulture);
            }
        }
        
        internal static string Msg0087 {
            get {
                return ResourceManager.GetString("Msg0087", resourceCulture);
            }
        }
        
        internal static string Msg0088 {
            get {
                return ResourceManager.GetString("Msg0088", resourceCulture);
            }
        }
        
        internal static string Msg0089 {
            get {
                return ResourceManager.GetString("Msg0089", resourceCulture);
            }
        }
        
        internal static string Msg0090 {
            get {
                return ResourceManager.GetString("Msg0090", resourceCulture);
            }
        }
        
        internal static string Msg0091 {
            get {
                return ResourceManager.GetString("Msg0091", resourceCulture);
            }
        }
        
        internal static string Msg0092 {
            get {
                return ResourceManager.GetString("Msg0092", resourceCulture);
            }
        }
        
        internal static string Msg0093 {
            get {
                return ResourceManager.GetString("Msg0093", resourceCulture);
            }
        }
        
        internal static string Msg0094 {
            get {
                return ResourceManager.GetString("Msg0094", resourceCulture);
            }
        }
        
        internal static string Msg0095 {
            get {
                return ResourceManager.GetString("Msg0095", resourceCulture);
            }
        }
        
        internal static string Msg0096 {
            get {
                return ResourceManager.GetString("Msg0096", resourceCulture);
            }
        }
        
        internal static string Msg0097 {
            get {
                return ResourceManager.GetString("Msg0097", resourceCulture);
            }
        }
        
        internal static string Msg0098 {
            get {
                return ResourceManager.GetString("Msg0098", resourceCulture);
            }
        }
        
        internal static string Msg0099 {
            get {
                return ResourceManager.GetString("Msg0099", resourceCulture);
            }
        }
        
        internal static string Msg0100 {
            get {
                return ResourceManager.GetString("Msg0100", resourceCulture);
            }
        }
        
        internal static string Msg0101 {
            get {
                return ResourceManager.GetString("Msg0101", resourceCulture);
            }
        }
        
        internal static string Msg0102 {
            get {
                return ResourceManager.GetString("Msg0102", resourceCulture);
            }
        }
        
        internal static string Msg0103 {
            get {
                return ResourceManager.GetString("Msg0103", resourceCulture);
            }
        }
        
        internal static string Msg0104 {
            get {
                return ResourceManager.GetString("Msg0104", resourceCulture);
            }
        }
        
        internal static string Msg0105 {
            get {
                return ResourceManager.GetString("Msg0105", resourceCulture);
            }
        }
        
        internal static string Msg0106 {
            get {
                return ResourceManager.GetString("Msg0106", resourceCulture);
            }
        }
        
        internal static string Msg0107 {
            get {
                return ResourceManager.GetString("Msg0107", resourceCulture);
            }
        }
        
        internal static string Msg0108 {
            get {
                return ResourceManager.GetString("Msg0108", resourceCulture);
            }
        }
        
        internal static string Msg0109 {
            get {
                return ResourceManager.GetString("Msg0109", resourceCulture);
            }
        }
        
        internal static string Msg0110 {
            get {
                return ResourceManager.GetString("Msg0110", resourceCulture);
            }
        }
        
        internal static string Msg0111 {
            get {
                return ResourceManager.GetString("Msg0111", resourceCulture);
            }
        }
        
        internal static string Msg0112 {
            get {
                return ResourceManager.GetString("Msg0112", resourceCulture);
            }
        }
        
        internal static string Msg0113 {
            get {
                return ResourceManager.GetString("Msg0113", resourceCulture);
            }
        }
        
        internal static string Msg0114 {
            get {
                return ResourceManager.GetString("Msg0114", resourceCulture);
            }
        }
        
        internal static string Msg0115 {
            get {
                return ResourceManager.GetString("Msg0115", resourceCulture);
            }
        }
        
        internal static string Msg0116 {
            get {
                return ResourceManager.GetString("Msg0116", resourceCulture);
            }
        }
        
        internal static string Msg0117 {
            get {
                return ResourceManager.GetString("Msg0117", resourceCulture);
            }
        }
        
        internal static string Msg0118 {
            get {
                return ResourceManager.GetString("Msg0118", resourceCulture);
            }
        }
        
        internal static string Msg0119 {
            get {
                return ResourceManager.GetString("Msg0119", resourceCulture);
            }
        }
        
        internal static string Msg0120 {
            get {
                return ResourceManager.GetString("Msg0120", resourceCulture);
            }
        }
        
        internal static string Msg0121 {
            get {
                return ResourceManager.GetString("Msg0121", resourceCulture);
            }
        }
        
        internal static string Msg0122 {
            get {
                return ResourceManager.GetString("Msg0122", resourceCulture);
            }
        }
        
        internal static string Msg0123 {
            get {
                return ResourceManager.GetString("Msg0123", resourceCulture);
            }
        }
        
        internal static string Msg0124 {
            get {
                return ResourceManager.GetString("Msg0124", resourceCulture);
            }
        }
        
        internal static string Msg0125 {
            get {
                return ResourceManager.GetString("Msg0125", resourceCulture);
            }
        }
        
        internal static string Msg0126 {
            get {
                return ResourceManager.GetString("Msg0126", resourceCulture);
            }
        }
        
        internal static string Msg0127 {
            get {
                return ResourceManager.GetString("Msg0127", resourceCulture);
            }
        }
        
        internal static string Msg0128 {
            get {
                return ResourceManager.GetString("Msg0128", resourceCulture);
            }
        }
        
        internal static string Msg0129 {
            get {
                return ResourceManager.GetString("Msg0129", resourceCulture);
            }
        }
        
        internal static string Msg0130 {
            get {
                return ResourceManager.GetString("Msg0130", resourceCulture);
            }
        }
        
        internal static string Msg0131 {
            get {
                return ResourceManager.GetString("Msg0131", resourceCulture);
            }
        }
        
        internal static string Msg0132 {
            get {
                return ResourceManager.GetString("Msg0132", resourceCulture);
            }
        }
        
        internal static string Msg0133 {
            get {
                return ResourceManager.GetString("Msg0133", resourceCulture);
            }
        }
        
        internal static string Msg0134 {
            get {
                return ResourceManager.GetString("Msg0134", resourceCulture);
            }
        }
        
        internal static string Msg0135 {
            get {
                return ResourceManager.GetString("Msg0135", resourceCulture);
            }
        }
        
        internal static string Msg0136 {
            get {
                return ResourceManager.GetString("Msg0136", resourceCulture);
            }
        }
        
        internal static string Msg0137 {
            get {
                return ResourceManager.GetString("Msg0137", resourceCulture);
            }
        }
        
        internal static string Msg0138 {
            get {
                return ResourceManager.GetString("Msg0138", resourceCulture);
            }
        }
        
        internal static string Msg0139 {
            get {
                return ResourceManager.GetString("Msg0139", resourceCulture);
            }
        }
        
        internal static string Msg0140 {
            get {
                return ResourceManager.GetString("Msg0140", resourceCulture);
            }
        }
        
        internal static string Msg0141 {
            get {
                return ResourceManager.GetString("Msg0141", resourceCulture);
            }
        }
        
        internal static string Msg0142 {
            get {
                return ResourceManager.GetString("Msg0142", resourceCulture);
            }
        }
        
        internal static string Msg0143 {
            get {
                return ResourceManager.GetString("Msg0143", resourceCulture);
            }
        }
        
        internal static string Msg0144 {
            get {
                return ResourceManager.GetString("Msg0144", resourceCulture);
            }
        }
        
        internal static string Msg0145 {
            get {
                return ResourceManager.GetString("Msg0145", resourceCulture);
            }
        }
        
        internal static string Msg0146 {
            get {
                return ResourceManager.GetString("Msg0146", resourceCulture);
            }
        }
        
        internal static string Msg0147 {
            get {
                return ResourceManager.GetString("Msg0147", resourceCulture);
            }
        }
        
        internal static string Msg0148 {
            get {
                return ResourceManager.GetString("Msg0148", resourceCulture);
            }
        }
        
        internal static string Msg0149 {
            get {
                return ResourceManager.GetString("Msg0149", resourceCulture);
            }
        }
        
        internal static string Msg0150 {
            get {
                return ResourceManager.GetString("Msg0150", resourceCulture);
            }
        }
        
        internal static string Msg0151 {
            get {
                return ResourceManager.GetString("Msg0151", resourceCulture);
            }
        }
        
        internal static string Msg0152 {
            get {
                return ResourceManager.GetString("Msg0152", resourceCulture);
            }
        }
        
        internal static string Msg0153 {
            get {
                return ResourceManager.GetString("Msg0153", resourceCulture);
            }
        }
        
        internal static string Msg0154 {
            get {
                return ResourceManager.GetString("Msg0154", resourceCulture);
            }
        }
        
        internal static string Msg0155 {
            get {
                return ResourceManager.GetString("Msg0155", resourceCulture);
            }
        }
        
        internal static string Msg0156 {
            get {
                return ResourceManager.GetString("Msg0156", resourceCulture);
            }
        }
        
        internal static string Msg0157 {
            get {
                return ResourceManager.GetString("Msg0157", resourceCulture);
            }
        }
        
        internal static string Msg0158 {
            get {
                return ResourceManager.GetString("Msg0158", resourceCulture);
            }
        }
        
        internal static string Msg0159 {
            get {
                return ResourceManager.GetString("Msg0159", resourceCulture);
            }
        }
        
        internal static string Msg0160 {
            get {
                return ResourceManager.GetString("Msg0160", resourceCulture);
            }
        }
        
        internal static string Msg0161 {
            get {
                return ResourceManager.GetString("Msg0161", resourceCulture);
            }
        }
        
        internal static string Msg0162 {
            get {
                return ResourceManager.GetString("Msg0162", resourceCulture);
            }
        }
        
        internal static string Msg0163 {
            get {
                return ResourceManager.GetString("Msg0163", resourceCulture);
            }
        }
        
        internal static string Msg0164 {
            get {
                return ResourceManager.GetString("Msg0164", resourceCulture);
            }
        }
        
        internal static string Msg0165 {
            get {
                return ResourceManager.GetString("Msg0165", resourceCulture);
            }
        }
        
        internal static string Msg0166 {
            get {
                return ResourceManager.GetString("Msg0166", resourceCulture);
            }
        }
        
        internal static string Msg0167 {
            get {
                return ResourceManager.GetString("Msg0167", resourceCulture);
            }
        }
        
        internal static string Msg0168 {
            get {
                return ResourceManager.GetString("Msg0168", resourceCulture);
            }
        }
        
        internal static string Msg0169 {
            get {
                return ResourceManager.GetString("Msg0169", resourceCulture);
            }
        }
        
        internal static string Msg0170 {
            get {
                return ResourceManager.GetString("Msg0170", resourceCulture);
            }
        }
        
        internal static string Msg0171 {
            get {
                return ResourceManager.GetString("Msg0171", resourceCulture);
            }
        }
        
        internal static string Msg0172 {
            get {
                return ResourceManager.GetString("Msg0172", resourceCulture);
            }
        }
        
        internal static string Msg0173 {
            get {
                return ResourceManager.GetString("Msg0173", resourceCulture);
            }
        }
        
        internal static string Msg0174 {
            get {
                return ResourceManager.GetString("Msg0174", resourceCulture);
            }
        }
        
        internal static string Msg0175 {
            get {
                return ResourceManager.GetString("Msg0175", resourceCulture);
            }
        }
        
        internal static string Msg0176 {
            get {
                return ResourceManager.GetString("Msg0176", resourceCulture);
            }
        }
        
        internal static string Msg0177 {
            get {
                return ResourceManager.GetString("Msg0177", resourceCulture);
            }
        }
        
        internal static string Msg0178 {
            get {
                return ResourceManager.GetString("Msg0178", resourceCulture);
            }
        }
        
        internal static string Msg0179 {
            get {
                return ResourceManager.GetString("Msg0179", resourceCulture);
            }
        }
        
        internal static string Msg0180 {
            get {
                return ResourceManager.GetString("Msg0180", resourceCulture);
            }
        }
        
        internal static string Msg0181 {
            get {
                return ResourceManager.GetString("Msg0181", resourceCulture);
            }
        }
        
        internal static string Msg0182 {
            get {
                return ResourceManager.GetString("Msg0182", resourceCulture);
            }
        }
        
        internal static string Msg0183 {
            get {
                return ResourceManager.GetString("Msg0183", resourceCulture);
            }
        }
        
        internal static string Msg0184 {
            get {
                return ResourceManager.GetString("Msg0184", resourceCulture);
            }
        }
        
        internal static string Msg0185 {
            get {
                return ResourceManager.GetString("Msg0185", resourceCulture);
            }
        }
        
        internal static string Msg0186 {
            get {
                return ResourceManager.GetString("Msg0186", resourceCulture);
            }
        }
        
        internal static string Msg0187 {
            get {
                return ResourceManager.GetString("Msg0187", resourceCulture);
            }
        }
        
        internal static string Msg0188 {
            get {
                return ResourceManager.GetString("Msg0188", resourceCulture);
            }
        }
        
        internal static string Msg0189 {
            get {
                return ResourceManager.GetString("Msg0189", resourceCulture);
            }
        }
        
        internal static string Msg0190 {
            get {
                return ResourceManager.GetString("Msg0190", resourceCulture);
            }
        }
        
        internal static string Msg0191 {
            get {
                return ResourceManager.GetString("Msg0191", resourceCulture);
            }
        }
        
        internal static string Msg0192 {
            get {
                return ResourceManager.GetString("Msg0192", resourceCulture);
            }
        }
        
        internal static string Msg0193 {
            get {
                return ResourceManager.GetString("Msg0193", resourceCulture);
            }
        }
        
        internal static string Msg0194 {
            get {
                return ResourceManager.GetString("Msg0194", resourceCulture);
            }
        }
        
        internal static string Msg0195 {
            get {
                return ResourceManager.GetString("Msg0195", resourceCulture);
            }
        }
        
        internal static string Msg0196 {
            get {
                return ResourceManager.GetString("Msg0196", resourceCulture);
            }
        }
        
        internal static string Msg0197 {
            get {
                return ResourceManager.GetString("Msg0197", resourceCulture);
            }
        }
        
        internal static string Msg0198 {
            get {
                return ResourceManager.GetString("Msg0198", resourceCulture);
            }
        }
        
        internal static string Msg0199 {
            get {
                return ResourceManager.GetString("Msg0199", resourceCulture);
            }
        }
        
        internal static string Msg0200 {
            get {
                return ResourceManager.GetString("Msg0200", resourceCulture);
            }
        }
        
        internal static string Msg0201 {
            get {
                return ResourceManager.GetString("Msg0201", resourceCulture);
            }
        }
        
        internal static string Msg0202 {
            get {
                return ResourceManager.GetString("Msg0202", resourceCulture);
            }
        }
        
        internal static string Msg0203 {
            get {
                return ResourceManager.GetString("Msg0203", resourceCulture);
            }
        }
        
        internal static string Msg0204 {
            get {
                return ResourceManager.GetString("Msg0204", resourceCulture);
            }
        }
        
        internal static string Msg0205 {
            get {
                return ResourceManager.GetString("Msg0205", resourceCulture);
            }
        }
        
        internal static string Msg0206 {
            get {
                return ResourceManager.GetString("Msg0206", resourceCulture);
            }
        }
        
        internal static string Msg0207 {
            get {
                return ResourceManager.GetString("Msg0207", resourceCulture);
            }
        }
        
        internal static string Msg0208 {
            get {
                return ResourceManager.GetString("Msg0208", resourceCulture);
            }
        }
        
        internal static string Msg0209 {
            get {
                return ResourceManager.GetString("Msg0209", resourceCulture);
            }
        }
        
        internal static string Msg0210 {
            get {
                return ResourceManager.GetString("Msg0210", resourceCulture);
            }
        }
        
        internal static string Msg0211 {
            get {
                return ResourceManager.GetString("Msg0211", resourceCulture);
            }
        }
        
        internal static string Msg0212 {
            get {
                return ResourceManager.GetString("Msg0212", resourceCulture);
            }
        }
        
        internal static string Msg0213 {
            get {
                return ResourceManager.GetString("Msg0213", resourceCulture);
            }
        }
        
        internal static string Msg0214 {
            get {
                return ResourceManager.GetString("Msg0214", resourceCulture);
            }
        }
        
        internal static string Msg0215 {
            get {
                return ResourceManager.GetString("Msg0215", resourceCulture);
            }
        }
        
        internal static string Msg0216 {
            get {
                return ResourceManager.GetString("Msg0216", resourceCulture);
            }
        }
        
        internal static string Msg0217 {
            get {
                return ResourceManager.GetString("Msg0217", resourceCulture);
            }
        }
        
        internal static string Msg0218 {
            get {
                return ResourceManager.GetString("Msg0218", resourceCulture);
            }
        }
        
        internal static string Msg0219 {
            get {
                return ResourceManager.GetString("Msg0219", resourceCulture);
            }
        }
        
        internal static string Msg0220 {
            get {
                return ResourceManager.GetString("Msg0220", resourceCulture);
            }
        }
        
        internal static string Msg0221 {
            get {
                return ResourceManager.GetString("Msg0221", resourceCulture);
            }
        }
        
        internal static string Msg0222 {
            get {
                return ResourceManager.GetString("Msg0222", resourceCulture);
            }
        }
        
        internal static string Msg0223 {
            get {
                return ResourceManager.GetString("Msg0223", resourceCulture);
            }
        }
        
        internal static string Msg0224 {
            get {
                return ResourceManager.GetString("Msg0224", resourceCulture);
            }
        }
        
        internal static string Msg0225 {
            get {
                return ResourceManager.GetString("Msg0225", resourceCulture);
            }
        }
        
        internal static string Msg0226 {
            get {
                return ResourceManager.GetString("Msg0226", resourceCulture);
            }
        }
        
        internal static string Msg0227 {
            get {
                return ResourceManager.GetString("Msg0227", resourceCulture);
            }
        }
        
        internal static string Msg0228 {
            get {
                return ResourceManager.GetString("Msg0228", resourceCulture);
            }
        }
        
        internal static string Msg0229 {
            get {
                return ResourceManager.GetString("Msg0229", resourceCulture);
            }
        }
        
        internal static string Msg0230 {
            get {
                return ResourceManager.GetString("Msg0230", resourceCulture);
            }
        }
        
        internal static string Msg0231 {
            get {
                return ResourceManager.GetString("Msg0231", resourceCulture);
            }
        }
        
        internal static string Msg0232 {
            get {
                return ResourceManager.GetString("Msg0232", resourceCulture);
            }
        }
        
        internal static string Msg0233 {
            get {
                return ResourceManager.GetString("Msg0233", resourceCulture);
            }
        }
        
        internal static string Msg0234 {
            get {
                return ResourceManager.GetString("Msg0234", resourceCulture);
            }
        }
        
        internal static string Msg0235 {
            get {
                return ResourceManager.GetString("Msg0235", resourceCulture);
            }
        }
        
        internal static string Msg0236 {
            get {
                return ResourceManager.GetString("Msg0236", resourceCulture);
            }
        }
        
        internal static string Msg0237 {
            get {
                return ResourceManager.GetString("Msg0237", resourceCulture);
            }
        }
        
        internal static string Msg0238 {
            get {
                return ResourceManager.GetString("Msg0238", resourceCulture);
            }
        }
        
        internal static string Msg0239 {
            get {
                return ResourceManager.GetString("Msg0239", resourceCulture);
            }
        }
        
        internal static string Msg0240 {
            get {
                return ResourceManager.GetString("Msg0240", resourceCulture);
            }
        }
        
        internal static string Msg0241 {
            get {
                return ResourceManager.GetString("Msg0241", resourceCulture);
            }
        }
        
        internal static string Msg0242 {
            get {
                return ResourceManager.GetString("Msg0242", resourceCulture);
            }
        }
        
        internal static string Msg0243 {
            get {
                return ResourceManager.GetString("Msg0243", resourceCulture);
            }
        }
        
        internal static string Msg0244 {
            get {
                return ResourceManager.GetString("Msg0244", resourceCulture);
            }
        }
        
        internal static string Msg0245 {
            get {
                return ResourceManager.GetString("Msg0245", resourceCulture);
            }
        }
        
        internal static string Msg0246 {
            get {
                return ResourceManager.GetString("Msg0246", resourceCulture);
            }
        }
        
        internal static string Msg0247 {
            get {
                return ResourceManager.GetString("Msg0247", resourceCulture);
            }
        }
        
        internal static string Msg0248 {
            get {
                return ResourceManager.GetString("Msg0248", resourceCulture);
            }
        }
        
        internal static string Msg0249 {
            get {
                return ResourceManager.GetString("Msg0249", resourceCulture);
            }
        }
        
        internal static string Msg0250 {
            get {
                return ResourceManager.GetString("Msg0250", resourceCulture);
            }
        }
        
        internal static string Msg0251 {
            get {
                return ResourceManager.GetString("Msg0251", resourceCulture);
            }
        }
        
        internal static string Msg0252 {
            get {
                return ResourceManager.GetString("Msg0252", resourceCulture);
            }
        }
        
        internal static string Msg0253 {
            get {
                return ResourceManager.GetString("Msg0253", resourceCulture);
            }
        }
        
        internal static string Msg0254 {
            get {
                return ResourceManager.GetString("Msg0254", resourceCulture);
            }
        }
        
        internal static string Msg0255 {
            get {
                return ResourceManager.GetString("Msg0255", resourceCulture);
            }
        }
        
        internal static string Msg0256 {
            get {
                return ResourceManager.GetString("Msg0256", resourceCulture);
            }
        }
        
        internal static string Msg0257 {
            get {
                return ResourceManager.GetString("Msg0257", resourceCulture);
            }
        }
        
        internal static string Msg0258 {
            get {
                return ResourceManager.GetString("Msg0258", resourceCulture);
            }
        }
        
        internal static string Msg0259 {
            get {
                return ResourceManager.GetString("Msg0259", resourceCulture);
            }
        }
        
        internal static string Msg0260 {
            get {
                return ResourceManager.GetString("Msg0260", resourceCulture);
            }
        }
        
        internal static string Msg0261 {
            get {
                return ResourceManager.GetString("Msg0261", resourceCulture);
            }
        }
        
        internal static string Msg0262 {
            get {
                return ResourceManager.GetString("Msg0262", resourceCulture);
            }
        }
        
        internal static string Msg0263 {
            get {
                return ResourceManager.GetString("Msg0263", resourceCulture);
            }
        }
        
        internal static string Msg0264 {
            get {
                return ResourceManager.GetString("Msg0264", resourceCulture);
            }
        }
        
        internal static string Msg0265 {
            get {
                return ResourceManager.GetString("Msg0265", resourceCulture);
            }
        }
        
        internal static string Msg0266 {
            get {
                return ResourceManager.GetString("Msg0266", resourceCulture);
            }
        }
        
        internal static string Msg0267 {
            get {
                return ResourceManager.GetString("Msg0267", resourceCulture);
            }
        }
        
        internal static string Msg0268 {
            get {
                return ResourceManager.GetString("Msg0268", resourceCulture);
            }
        }
        
        internal static string Msg0269 {
            get {
                return ResourceManager.GetString("Msg0269", resourceCulture);
            }
        }
        
        internal static string Msg0270 {
            get {
                return ResourceManager.GetString("Msg0270", resourceCulture);
            }
        }
        
        internal static string Msg0271 {
            get {
                return ResourceManager.GetString("Msg0271", resourceCulture);
            }
        }
        
        internal static string Msg0272 {
            get {
                return ResourceManager.GetString("Msg0272", resourceCulture);
            }
        }
        
        internal static string Msg0273 {
            get {
                return ResourceManager.GetString("Msg0273", resourceCulture);
            }
        }
        
        internal static string Msg0274 {
            get {
                return ResourceManager.GetString("Msg0274", resourceCulture);
            }
        }
        
        internal static string Msg0275 {
            get {
                return ResourceManager.GetString("Msg0275", resourceCulture);
            }
        }
        
        internal static string Msg0276 {
            get {
                return ResourceManager.GetString("Msg0276", resourceCulture);
            }
        }
        
        internal static string Msg0277 {
            get {
                return ResourceManager.GetString("Msg0277", resourceCulture);
            }
        }
        
        internal static string Msg0278 {
            get {
                return ResourceManager.GetString("Msg0278", resourceCulture);
            }
        }
        
        internal static string Msg0279 {
            get {
                return ResourceManager.GetString("Msg0279", resourceCulture);
            }
        }
        
        internal static string Msg0280 {
            get {
                return ResourceManager.GetString("Msg0280", resourceCulture);
            }
        }
        
        internal static string Msg0281 {
            get {
                return ResourceManager.GetString("Msg0281", resourceCulture);
            }
        }
        
        internal static string Msg0282 {
            get {
                return ResourceManager.GetString("Msg0282", resourceCulture);
            }
        }
        
        internal static string Msg0283 {
            get {
                return ResourceManager.GetString("Msg0283", resourceCulture);
            }
        }
        
        internal static string Msg0284 {
            get {
                return ResourceManager.GetString("Msg0284", resourceCulture);
            }
        }
        
        internal static string Msg0285 {
            get {
                return ResourceManager.GetString("Msg0285", resourceCulture);
            }
        }
        
        internal static string Msg0286 {
            get {
                return ResourceManager.GetString("Msg0286", resourceCulture);
            }
        }
        
        internal static string Msg0287 {
            get {
                return ResourceManager.GetString("Msg0287", resourceCulture);
            }
        }
        
        internal static string Msg0288 {
            get {
                return ResourceManager.GetString("Msg0288", resourceCulture);
            }
        }
        
        internal static string Msg0289 {
            get {
                return ResourceManager.GetString("Msg0289", resourceCulture);
            }
        }
        
        internal static string Msg0290 {
            get {
                return ResourceManager.GetString("Msg0290", resourceCulture);
            }
        }
        
        internal static string Msg0291 {
            get {
                return ResourceManager.GetString("Msg0291", resourceCulture);
            }
        }
        
        internal static string Msg0292 {
            get {
                return ResourceManager.GetString("Msg0292", resourceCulture);
            }
        }
        
        internal static string Msg0293 {
            get {
                return ResourceManager.GetString("Msg0293", resourceCulture);
            }
        }
        
        internal static string Msg0294 {
            get {
                return ResourceManager.GetString("Msg0294", resourceCulture);
            }
        }
        
        internal static string Msg0295 {
            get {
                return ResourceManager.GetString("Msg0295", resourceCulture);
            }
        }
        
        internal static string Msg0296 {
            get {
                return ResourceManager.GetString("Msg0296", resourceCulture);
            }
        }
        
        internal static string Msg0297 {
            get {
                return ResourceManager.GetString("Msg0297", resourceCulture);
            }
        }
        
        internal static string Msg0298 {
            get {
                return ResourceManager.GetString("Msg0298", resourceCulture);
            }
        }
        
        internal static string Msg0299 {
            get {
                return ResourceManager.GetString("Msg0299", resourceCulture);
            }
        }
        
        internal static string Msg0300 {
            get {
                return ResourceManager.GetString("Msg0300", resourceCulture);
            }
        }
        
        internal static string Msg0301 {
            get {
                return ResourceManager.GetString("Msg0301", resourceCulture);
            }
        }
        
        internal static string Msg0302 {
            get {
                return ResourceManager.GetString("Msg0302", resourceCulture);
            }
        }
        
        internal static string Msg0303 {
            get {
                return ResourceManager.GetString("Msg0303", resourceCulture);
            }
        }
        
        internal static string Msg0304 {
            get {
                return ResourceManager.GetString("Msg0304", resourceCulture);
            }
        }
        
        internal static string Msg0305 {
            get {
                return ResourceManager.GetString("Msg0305", resourceCulture);
            }
        }
        
        internal static string Msg0306 {
            get {
                return ResourceManager.GetString("Msg0306", resourceCulture);
            }
        }
        
        internal static string Msg0307 {
            get {
                return ResourceManager.GetString("Msg0307", resourceCulture);
            }
        }
        
        internal static string Msg0308 {
            get {
                return ResourceManager.GetString("Msg0308", resourceCulture);
            }
        }
        
        internal static string Msg0309 {
            get {
                return ResourceManager.GetString("Msg0309", resourceCulture);
            }
        }
        
        internal static string Msg0310 {
            get {
                return ResourceManager.GetString("Msg0310", resourceCulture);
            }
        }
        
        internal static string Msg0311 {
            get {
                return ResourceManager.GetString("Msg0311", resourceCulture);
            }
        }
        
        internal static string Msg0312 {
            get {
                return ResourceManager.GetString("Msg0312", resourceCulture);
            }
        }
        
        internal static string Msg0313 {
            get {
                return ResourceManager.GetString("Msg0313", resourceCulture);
            }
        }
        
        internal static string Msg0314 {
            get {
                return ResourceManager.GetString("Msg0314", resourceCulture);
            }
        }
        
        internal static string Msg0315 {
            get {
                return ResourceManager.GetString("Msg0315", resourceCulture);
            }
        }
        
        internal static string Msg0316 {
            get {
                return ResourceManager.GetString("Msg0316", resourceCulture);
            }
        }
        
        internal static string Msg0317 {
            get {
                return ResourceManager.GetString("Msg0317", resourceCulture);
            }
        }
        
        internal static string Msg0318 {
            get {
                return ResourceManager.GetString("Msg0318", resourceCulture);
            }
        }
        
        internal static string Msg0319 {
            get {
                return ResourceManager.GetString("Msg0319", resourceCulture);
            }
        }
        
        internal static string Msg0320 {
            get {
                return ResourceManager.GetString("Msg0320", resourceCulture);
            }
        }
        
        internal static string Msg0321 {
            get {
                return ResourceManager.GetString("Msg0321", resourceCulture);
            }
        }
        
        internal static string Msg0322 {
            get {
                return ResourceManager.GetString("Msg0322", resourceCulture);
            }
        }
        
        internal static string Msg0323 {
            get {
                return ResourceManager.GetString("Msg0323", resourceCulture);
            }
        }
        
        internal static string Msg0324 {
            get {
                return ResourceManager.GetString("Msg0324", resourceCulture);
            }
        }
        
        internal static string Msg0325 {
            get {
                return ResourceManager.GetString("Msg0325", resourceCulture);
            }
        }
        
        internal static string Msg0326 {
            get {
                return ResourceManager.GetString("Msg0326", resourceCulture);
            }
        }
        
        internal static string Msg0327 {
            get {
                return ResourceManager.GetString("Msg0327", resourceCulture);
            }
        }
        
        internal static string Msg0328 {
            get {
                return ResourceManager.GetString("Msg0328", resourceCulture);
            }
        }
        
        internal static string Msg0329 {
            get {
                return ResourceManager.GetString("Msg0329", resourceCulture);
            }
        }
        
        internal static string Msg0330 {
            get {
                return ResourceManager.GetString("Msg0330", resourceCulture);
            }
        }
        
        internal static string Msg0331 {
            get {
                return ResourceManager.GetString("Msg0331", resourceCulture);
            }
        }
        
        internal static string Msg0332 {
            get {
                return ResourceManager.GetString("Msg0332", resourceCulture);
            }
        }
        
        internal static string Msg0333 {
            get {
                return ResourceManager.GetString("Msg0333", resourceCulture);
            }
        }
        
        internal static string Msg0334 {
            get {
                return ResourceManager.GetString("Msg0334", resourceCulture);
            }
        }
        
        internal static string Msg0335 {
            get {
                return ResourceManager.GetString("Msg0335", resourceCulture);
            }
        }
        
        internal static string Msg0336 {
            get {
                return ResourceManager.GetString("Msg0336", resourceCulture);
            }
        }
        
        internal static string Msg0337 {
            get {
                return ResourceManager.GetString("Msg0337", resourceCulture);
            }
        }
        
        internal static string Msg0338 {
            get {
                return ResourceManager.GetString("Msg0338", resourceCulture);
            }
        }
        
        internal static string Msg0339 {
            get {
                return ResourceManager.GetString("Msg0339", resourceCulture);
            }
        }
        
        internal static string Msg0340 {
            get {
                return ResourceManager.GetString("Msg0340", resourceCulture);
            }
        }
        
        internal static string Msg0341 {
            get {
                return ResourceManager.GetString("Msg0341", resourceCulture);
            }
        }
        
        internal static string Msg0342 {
            get {
                return ResourceManager.GetString("Msg0342", resourceCulture);
            }
        }
        
        internal static string Msg0343 {
            get {
                return ResourceManager.GetString("Msg0343", resourceCulture);
            }
        }
        
        internal static string Msg0344 {
            get {
                return ResourceManager.GetString("Msg0344", resourceCulture);
            }
        }
        
        internal static string Msg0345 {
            get {
                return ResourceManager.GetString("Msg0345", resourceCulture);
            }
        }
        
        internal static string Msg0346 {
            get {
                return ResourceManager.GetString("Msg0346", resourceCulture);
            }
        }
        
        internal static string Msg0347 {
            get {
                return ResourceManager.GetString("Msg0347", resourceCulture);
            }
        }
        
        internal static string Msg0348 {
            get {
                return ResourceManager.GetString("Msg0348", resourceCulture);
            }
        }
        
        internal static string Msg0349 {
            get {
                return ResourceManager.GetString("Msg0349", resourceCulture);
            }
        }
        
        internal static string Msg0350 {
            get {
                return ResourceManager.GetString("Msg0350", resourceCulture);
            }
        }
        
        internal static string Msg0351 {
            get {
                return ResourceManager.GetString("Msg0351", resourceCulture);
            }
        }
        
        internal static string Msg0352 {
            get {
                return ResourceManager.GetString("Msg0352", resourceCulture);
            }
        }
        
        internal static string Msg0353 {
            get {
                return ResourceManager.GetString("Msg0353", resourceCulture);
            }
        }
        
        internal static string Msg0354 {
            get {
                return ResourceManager.GetString("Msg0354", resourceCulture);
            }
        }
        
        internal static string Msg0355 {
            get {
                return ResourceManager.GetString("Msg0355", resourceCulture);
            }
        }
        
        internal static string Msg0356 {
            get {
                return ResourceManager.GetString("Msg0356", resourceCulture);
            }
        }
        
        internal static string Msg0357 {
            get {
                return ResourceManager.GetString("Msg0357", resourceCulture);
            }
        }
        
        internal static string Msg0358 {
            get {
                return ResourceManager.GetString("Msg0358", resourceCulture);
            }
        }
        
        internal static string Msg0359 {
            get {
                return ResourceManager.GetString("Msg0359", resourceCulture);
            }
        }
        
        internal static string Msg0360 {
            get {
                return ResourceManager.GetString("Msg0360", resourceCulture);
            }
        }
        
        internal static string Msg0361 {
            get {
                return ResourceManager.GetString("Msg0361", resourceCulture);
            }
        }
        
        internal static string Msg0362 {
            get {
                return ResourceManager.GetString("Msg0362", resourceCulture);
            }
        }
        
        internal static string Msg0363 {
            get {
                return ResourceManager.GetString("Msg0363", resourceCulture);
            }
        }
        
        internal static string Msg0364 {
            get {
                return ResourceManager.GetString("Msg0364", resourceCulture);
            }
        }
        
        internal static string Msg0365 {
            get {
                return ResourceManager.GetString("Msg0365", resourceCulture);
            }
        }
        
        internal static string Msg0366 {
            get {
                return ResourceManager.GetString("Msg0366", resourceCulture);
            }
        }
        
        internal static string Msg0367 {
            get {
                return ResourceManager.GetString("Msg0367", resourceCulture);
            }
        }
        
        internal static string Msg0368 {
            get {
                return ResourceManager.GetString("Msg0368", resourceCulture);
            }
        }
        
        internal static string Msg0369 {
            get {
                return ResourceManager.GetString("Msg0369", resourceCulture);
            }
        }
        
        internal static string Msg0370 {
            get {
                return ResourceManager.GetString("Msg0370", resourceCulture);
            }
        }
        
        internal static string Msg0371 {
            get {
                return ResourceManager.GetString("Msg0371", resourceCulture);
            }
        }
        
        internal static string Msg0372 {
            get {
                return ResourceManager.GetString("Msg0372", resourceCulture);
            }
        }
        
        internal static string Msg0373 {
            get {
                return ResourceManager.GetString("Msg0373", resourceCulture);
            }
        }
        
        internal static string Msg0374 {
            get {
                return ResourceManager.GetString("Msg0374", resourceCulture);
            }
        }
        
        internal static string Msg0375 {
            get {
                return ResourceManager.GetString("Msg0375", resourceCulture);
            }
        }
        
        internal static string Msg0376 {
            get {
                return ResourceManager.GetString("Msg0376", resourceCulture);
            }
        }
        
        internal static string Msg0377 {
            get {
                return ResourceManager.GetString("Msg0377", resourceCulture);
            }
        }
        
        internal static string Msg0378 {
            get {
                return ResourceManager.GetString("Msg0378", resourceCulture);
            }
        }
        
        internal static string Msg0379 {
            get {
                return ResourceManager.GetString("Msg0379", resourceCulture);
            }
        }
        
        internal static string Msg0380 {
            get {
                return ResourceManager.GetString("Msg0380", resourceCulture);
            }
        }
        
        internal static string Msg0381 {
            get {
                return ResourceManager.GetString("Msg0381", resourceCulture);
            }
        }
        
        internal static string Msg0382 {
            get {
                return ResourceManager.GetString("Msg0382", resourceCulture);
            }
        }
        
        internal static string Msg0383 {
            get {
                return ResourceManager.GetString("Msg0383", resourceCulture);
            }
        }
        
        internal static string Msg0384 {
            get {
                return ResourceManager.GetString("Msg0384", resourceCulture);
            }
        }
        
        internal static string Msg0385 {
            get {
                return ResourceManager.GetString("Msg0385", resourceCulture);
            }
        }
        
        internal static string Msg0386 {
            get {
                return ResourceManager.GetString("Msg0386", resourceCulture);
            }
        }
        
        internal static string Msg0387 {
            get {
                return ResourceManager.GetString("Msg0387", resourceCulture);
            }
        }
        
        internal static string Msg0388 {
            get {
                return ResourceManager.GetString("Msg0388", resourceCulture);
            }
        }
        
        internal static string Msg0389 {
            get {
                return ResourceManager.GetString("Msg0389", resourceCulture);
            }
        }
        
        internal static string Msg0390 {
            get {
                return ResourceManager.GetString("Msg0390", resourceCulture);
            }
        }
        
        internal static string Msg0391 {
            get {
                return ResourceManager.GetString("Msg0391", resourceCulture);
            }
        }
        
        internal static string Msg0392 {
            get {
                return ResourceManager.GetString("Msg0392", resourceCulture);
            }
        }
        
        internal static string Msg0393 {
            get {
                return ResourceManager.GetString("Msg0393", resourceCulture);
            }
        }
        
        internal static string Msg0394 {
            get {
                return ResourceManager.GetString("Msg0394", resourceCulture);
            }
        }
        
        internal static string Msg0395 {
            get {
                return ResourceManager.GetString("Msg0395", resourceCulture);
            }
        }
        
        internal static string Msg0396 {
            get {
                return ResourceManager.GetString("Msg0396", resourceCulture);
            }
        }
        
        internal static string Msg0397 {
            get {
                return ResourceManager.GetString("Msg0397", resourceCulture);
            }
        }
        
        internal static string Msg0398 {
            get {
                return ResourceManager.GetString("Msg0398", resourceCulture);
            }
        }
        
        internal static string Msg0399 {
            get {
                return ResourceManager.GetString("Msg0399", resourceCulture);
            }
        }
        
        internal static string Msg0400 {
            get {
                return ResourceManager.GetString("Msg0400", resourceCulture);
            }
        }
        
        internal static string Msg0401 {
            get {
                return ResourceManager.GetString("Msg0401", resourceCulture);
            }
        }
        
        internal static string Msg0402 {
            get {
                return ResourceManager.GetString("Msg0402", resourceCulture);
            }
        }
        
        internal static string Msg0403 {
            get {
                return ResourceManager.GetString("Msg0403", resourceCulture);
            }
        }
        
        internal static string Msg0404 {
            get {
                return ResourceManager.GetString("Msg0404", resourceCulture);
            }
        }
        
        internal static string Msg0405 {
            get {
                return ResourceManager.GetString("Msg0405", resourceCulture);
            }
        }
        
        internal static string Msg0406 {
            get {
                return ResourceManager.GetString("Msg0406", resourceCulture);
            }
        }
        
        internal static string Msg0407 {
            get {
                return ResourceManager.GetString("Msg0407", resourceCulture);
            }
        }
        
        internal static string Msg0408 {
            get {
                return ResourceManager.GetString("Msg0408", resourceCulture);
            }
        }
        
        internal static string Msg0409 {
            get {
                return ResourceManager.GetString("Msg0409", resourceCulture);
            }
        }
        
        internal static string Msg0410 {
            get {
                return ResourceManager.GetString("Msg0410", resourceCulture);
            }
        }
        
        internal static string Msg0411 {
            get {
                return ResourceManager.GetString("Msg0411", resourceCulture);
            }
        }
        
        internal static string Msg0412 {
            get {
                return ResourceManager.GetString("Msg0412", resourceCulture);
            }
        }
        
        internal static string Msg0413 {
            get {
                return ResourceManager.GetString("Msg0413", resourceCulture);
            }
        }
        
        internal static string Msg0414 {
            get {
                return ResourceManager.GetString("Msg0414", resourceCulture);
            }
        }
        
        internal static string Msg0415 {
            get {
                return ResourceManager.GetString("Msg0415", resourceCulture);
            }
        }
        
        internal static string Msg0416 {
            get {
                return ResourceManager.GetString("Msg0416", resourceCulture);
            }
        }
        
        internal static string Msg0417 {
            get {
                return ResourceManager.GetString("Msg0417", resourceCulture);
            }
        }
        
        internal static string Msg0418 {
            get {
                return ResourceManager.GetString("Msg0418", resourceCulture);
            }
        }
        
        internal static string Msg0419 {
            get {
                return ResourceManager.GetString("Msg0419", resourceCulture);
            }
        }
        
        internal static string Msg0420 {
            get {
                return ResourceManager.GetString("Msg0420", resourceCulture);
            }
        }
        
        internal static string Msg0421 {
            get {
                return ResourceManager.GetString("Msg0421", resourceCulture);
            }
        }
        
        internal static string Msg0422 {
            get {
                return ResourceManager.GetString("Msg0422", resourceCulture);
            }
        }
        
        internal static string Msg0423 {
            get {
                return ResourceManager.GetString("Msg0423", resourceCulture);
            }
        }
        
        internal static string Msg0424 {
            get {
                return ResourceManager.GetString("Msg0424", resourceCulture);
            }
        }
        
        internal static string Msg0425 {
            get {
                return ResourceManager.GetString("Msg0425", resourceCulture);
            }
        }
        
        internal static string Msg0426 {
            get {
                return ResourceManager.GetString("Msg0426", resourceCulture);
            }
        }
        
        internal static string Msg0427 {
            get {
                return ResourceManager.GetString("Msg0427", resourceCulture);
            }
        }
        
        internal static string Msg0428 {
            get {
                return ResourceManager.GetString("Msg0428", resourceCulture);
            }
        }
        
        internal static string Msg0429 {
            get {
                return ResourceManager.GetString("Msg0429", resourceCulture);
            }
        }
        
        internal static string Msg0430 {
            get {
                return ResourceManager.GetString("Msg0430", resourceCulture);
            }
        }
        
        internal static string Msg0431 {
            get {
                return ResourceManager.GetString("Msg0431", resourceCulture);
            }
        }
        
        internal static string Msg0432 {
            get {
                return ResourceManager.GetString("Msg0432", resourceCulture);
            }
        }
        
        internal static string Msg0433 {
            get {
                return ResourceManager.GetString("Msg0433", resourceCulture);
            }
        }
        
        internal static string Msg0434 {
            get {
                return ResourceManager.GetString("Msg0434", resourceCulture);
            }
        }
        
        internal static string Msg0435 {
            get {
                return ResourceManager.GetString("Msg0435", resourceCulture);
            }
        }
        
        internal static string Msg0436 {
            get {
                return ResourceManager.GetString("Msg0436", resourceCulture);
            }
        }
        
        internal static string Msg0437 {
            get {
                return ResourceManager.GetString("Msg0437", resourceCulture);
            }
        }
        
        internal static string Msg0438 {
            get {
                return ResourceManager.GetString("Msg0438", resourceCulture);
            }
        }
        
        internal static string Msg0439 {
            get {
                return ResourceManager.GetString("Msg0439", resourceCulture);
            }
        }
        
        internal static string Msg0440 {
            get {
                return ResourceManager.GetString("Msg0440", resourceCulture);
            }
        }
        
        internal static string Msg0441 {
            get {
                return ResourceManager.GetString("Msg0441", resourceCulture);
            }
        }
        
        internal static string Msg0442 {
            get {
                return ResourceManager.GetString("Msg0442", resourceCulture);
            }
        }
        
        internal static string Msg0443 {
            get {
                return ResourceManager.GetString("Msg0443", resourceCulture);
            }
        }
        
        internal static string Msg0444 {
            get {
                return ResourceManager.GetString("Msg0444", resourceCulture);
            }
        }
        
        internal static string Msg0445 {
            get {
                return ResourceManager.GetString("Msg0445", resourceCulture);
            }
        }
        
        internal static string Msg0446 {
            get {
                return ResourceManager.GetString("Msg0446", resourceCulture);
            }
        }
        
        internal static string Msg0447 {
            get {
                return ResourceManager.GetString("Msg0447", resourceCulture);
            }
        }
        
        internal static string Msg0448 {
            get {
                return ResourceManager.GetString("Msg0448", resourceCulture);
            }
        }
        
        internal static string Msg0449 {
            get {
                return ResourceManager.GetString("Msg0449", resourceCulture);
            }
        }
        
        internal static string Msg0450 {
            get {
                return ResourceManager.GetString("Msg0450", resourceCulture);
            }
        }
        
        internal static string Msg0451 {
            get {
                return ResourceManager.GetString("Msg0451", resourceCulture);
            }
        }
        
        internal static string Msg0452 {
            get {
                return ResourceManager.GetString("Msg0452", resourceCulture);
            }
        }
        
        internal static string Msg0453 {
            get {
                return ResourceManager.GetString("Msg0453", resourceCulture);
            }
        }
        
        internal static string Msg0454 {
            get {
                return ResourceManager.GetString("Msg0454", resourceCulture);
            }
        }
        
        internal static string Msg0455 {
            get {
                return ResourceManager.GetString("Msg0455", resourceCulture);
            }
        }
        
        internal static string Msg0456 {
            get {
                return ResourceManager.GetString("Msg0456", resourceCulture);
            }
        }
        
        internal static string Msg0457 {
            get {
                return ResourceManager.GetString("Msg0457", resourceCulture);
            }
        }
        
        internal static string Msg0458 {
            get {
                return ResourceManager.GetString("Msg0458", resourceCulture);
            }
        }
        
        internal static string Msg0459 {
            get {
                return ResourceManager.GetString("Msg0459", resourceCulture);
            }
        }
        
        internal static string Msg0460 {
            get {
                return ResourceManager.GetString("Msg0460", resourceCulture);
            }
        }
        
        internal static string Msg0461 {
            get {
                return ResourceManager.GetString("Msg0461", resourceCulture);
            }
        }
        
        internal static string Msg0462 {
            get {
                return ResourceManager.GetString("Msg0462", resourceCulture);
            }
        }
        
        internal static string Msg0463 {
            get {
                return ResourceManager.GetString("Msg0463", resourceCulture);
            }
        }
        
        internal static string Msg0464 {
            get {
                return ResourceManager.GetString("Msg0464", resourceCulture);
            }
        }
        
        internal static string Msg0465 {
            get {
                return ResourceManager.GetString("Msg0465", resourceCulture);
            }
        }
        
        internal static string Msg0466 {
            get {
                return ResourceManager.GetString("Msg0466", resourceCulture);
            }
        }
        
        internal static string Msg0467 {
            get {
                return ResourceManager.GetString("Msg0467", resourceCulture);
            }
        }
        
        internal static string Msg0468 {
            get {
                return ResourceManager.GetString("Msg0468", resourceCulture);
            }
        }
        
        internal static string Msg0469 {
            get {
                return ResourceManager.GetString("Msg0469", resourceCulture);
            }
        }
        
        internal static string Msg0470 {
            get {
                return ResourceManager.GetString("Msg0470", resourceCulture);
            }
        }
        
        internal static string Msg0471 {
            get {
                return ResourceManager.GetString("Msg0471", resourceCulture);
            }
        }
        
        internal static string Msg0472 {
            get {
                return ResourceManager.GetString("Msg0472", resourceCulture);
            }
        }
        
        internal static string Msg0473 {
            get {
                return ResourceManager.GetString("Msg0473", resourceCulture);
            }
        }
        
        internal static string Msg0474 {
            get {
                return ResourceManager.GetString("Msg0474", resourceCulture);
            }
        }
        
        internal static string Msg0475 {
            get {
                return ResourceManager.GetString("Msg0475", resourceCulture);
            }
        }
        
        internal static string Msg0476 {
            get {
                return ResourceManager.GetString("Msg0476", resourceCulture);
            }
        }
        
        internal static string Msg0477 {
            get {
                return ResourceManager.GetString("Msg0477", resourceCulture);
            }
        }
        
        internal static string Msg0478 {
            get {
                return ResourceManager.GetString("Msg0478", resourceCulture);
            }
        }
        
        internal static string Msg0479 {
            get {
                return ResourceManager.GetString("Msg0479", resourceCulture);
            }
        }
        
        internal static string Msg0480 {
            get {
                return ResourceManager.GetString("Msg0480", resourceCulture);
            }
        }
        
        internal static string Msg0481 {
            get {
                return ResourceManager.GetString("Msg0481", resourceCulture);
            }
        }
        
        internal static string Msg0482 {
            get {
                return ResourceManager.GetString("Msg0482", resourceCulture);
            }
        }
        
        internal static string Msg0483 {
            get {
                return ResourceManager.GetString("Msg0483", resourceCulture);
            }
        }
        
        internal static string Msg0484 {
            get {
                return ResourceManager.GetString("Msg0484", resourceCulture);
            }
        }
        
        internal static string Msg0485 {
            get {
                return ResourceManager.GetString("Msg0485", resourceCulture);
            }
        }
        
        internal static string Msg0486 {
            get {
                return ResourceManager.GetString("Msg0486", resourceCulture);
            }
        }
        
        internal static string Msg0487 {
            get {
                return ResourceManager.GetString("Msg0487", resourceCulture);
            }
        }
        
        internal static string Msg0488 {
            get {
                return ResourceManager.GetString("Msg0488", resourceCulture);
            }
        }
        
        internal static string Msg0489 {
            get {
                return ResourceManager.GetString("Msg0489", resourceCulture);
            }
        }
        
        internal static string Msg0490 {
            get {
                return ResourceManager.GetString("Msg0490", resourceCulture);
            }
        }
        
        internal static string Msg0491 {
            get {
                return ResourceManager.GetString("Msg0491", resourceCulture);
            }
        }
        
        internal static string Msg0492 {
            get {
                return ResourceManager.GetString("Msg0492", resourceCulture);
            }
        }
        
        internal static string Msg0493 {
            get {
                return ResourceManager.GetString("Msg0493", resourceCulture);
            }
        }
        
        internal static string Msg0494 {
            get {
                return ResourceManager.GetString("Msg0494", resourceCulture);
            }
        }
        
        internal static string Msg0495 {
            get {
                return ResourceManager.GetString("Msg0495", resourceCulture);
            }
        }
        
        internal static string Msg0496 {
            get {
                return ResourceManager.GetString("Msg0496", resourceCulture);
            }
        }
        
        internal static string Msg0497 {
            get {
                return ResourceManager.GetString("Msg0497", resourceCulture);
            }
        }
        
        internal static string Msg0498 {
            get {
                return ResourceManager.GetString("Msg0498", resourceCulture);
            }
        }
        
        internal static string Msg0499 {
            get {
                return ResourceManager.GetString("Msg0499", resourceCulture);
            }
        }
        
        internal static string Msg0500 {
            get {
                return ResourceManager.GetString("Msg0500", resourceCulture);
            }
        }
        
        internal static string Msg0501 {
            get {
                return ResourceManager.GetString("Msg0501", resourceCulture);
            }
        }
        
        internal static string Msg0502 {
            get {
                return ResourceManager.GetString("Msg0502", resourceCulture);
            }
        }
        
        internal static string Msg0503 {
            get {
                return ResourceManager.GetString("Msg0503", resourceCulture);
            }
        }
        
        internal static string Msg0504 {
            get {
                return ResourceManager.GetString("Msg0504", resourceCulture);
            }
        }
        
        internal static string Msg0505 {
            get {
                return ResourceManager.GetString("Msg0505", resourceCulture);
            }
        }
        
        internal static string Msg0506 {
            get {
                return ResourceManager.GetString("Msg0506", resourceCulture);
            }
        }
        
        internal static string Msg0507 {
            get {
                return ResourceManager.GetString("Msg0507", resourceCulture);
            }
        }
        
        internal static string Msg0508 {
            get {
                return ResourceManager.GetString("Msg0508", resourceCulture);
            }
        }
        
        internal static string Msg0509 {
            get {
                return ResourceManager.GetString("Msg0509", resourceCulture);
            }
        }
        
        internal static string Msg0510 {
            get {
                return ResourceManager.GetString("Msg0510", resourceCulture);
            }
        }
        
        internal static string Msg0511 {
            get {
                return ResourceManager.GetString("Msg0511", resourceCulture);
            }
        }
        
        internal static string Msg0512 {
            get {
                return ResourceManager.GetString("Msg0512", resourceCulture);
            }
        }
        
        internal static string Msg0513 {
            get {
                return ResourceManager.GetString("Msg0513", resourceCulture);
            }
        }
        
        internal static string Msg0514 {
            get {
                return ResourceManager.GetString("Msg0514", resourceCulture);
            }
        }
        
        internal static string Msg0515 {
            get {
                return ResourceManager.GetString("Msg0515", resourceCulture);
            }
        }
        
        internal static string Msg0516 {
            get {
                return ResourceManager.GetString("Msg0516", resourceCulture);
            }
        }
        
        internal static string Msg0517 {
            get {
                return ResourceManager.GetString("Msg0517", resourceCulture);
            }
        }
        
        internal static string Msg0518 {
            get {
                return ResourceManager.GetString("Msg0518", resourceCulture);
            }
        }
        
        internal static string Msg0519 {
            get {
                return ResourceManager.GetString("Msg0519", resourceCulture);
            }
        }
        
        internal static string Msg0520 {
            get {
                return ResourceManager.GetString("Msg0520", resourceCulture);
            }
        }
        
        internal static string Msg0521 {
            get {
                return ResourceManager.GetString("Msg0521", resourceCulture);
            }
        }
        
        internal static string Msg0522 {
            get {
                return ResourceManager.GetString("Msg0522", resourceCulture);
            }
        }
        
        internal static string Msg0523 {
            get {
                return ResourceManager.GetString("Msg0523", resourceCulture);
            }
        }
        
        internal static string Msg0524 {
            get {
                return ResourceManager.GetString("Msg0524", resourceCulture);
            }
        }
        
        internal static string Msg0525 {
            get {
                return ResourceManager.GetString("Msg0525", resourceCulture);
            }
        }
        
        internal static string Msg0526 {
            get {
                return ResourceManager.GetString("Msg0526", resourceCulture);
            }
        }
        
        internal static string Msg0527 {
            get {
                return ResourceManager.GetString("Msg0527", resourceCulture);
            }
        }
        
        internal static string Msg0528 {
            get {
                return ResourceManager.GetString("Msg0528", resourceCulture);
            }
        }
        
        internal static string Msg0529 {
            get {
                return ResourceManager.GetString("Msg0529", resourceCulture);
            }
        }
        
        internal static string Msg0530 {
            get {
                return ResourceManager.GetString("Msg0530", resourceCulture);
            }
        }
        
        internal static string Msg0531 {
            get {
                return ResourceManager.GetString("Msg0531", resourceCulture);
            }
        }
        
        internal static string Msg0532 {
            get {
                return ResourceManager.GetString("Msg0532", resourceCulture);
            }
        }
        
        internal static string Msg0533 {
            get {
                return ResourceManager.GetString("Msg0533", resourceCulture);
            }
        }
        
        internal static string Msg0534 {
            get {
                return ResourceManager.GetString("Msg0534", resourceCulture);
            }
        }
        
        internal static string Msg0535 {
            get {
                return ResourceManager.GetString("Msg0535", resourceCulture);
            }
        }
        
        internal static string Msg0536 {
            get {
                return ResourceManager.GetString("Msg0536", resourceCulture);
            }
        }
        
        internal static string Msg0537 {
            get {
                return ResourceManager.GetString("Msg0537", resourceCulture);
            }
        }
        
        internal static string Msg0538 {
            get {
                return ResourceManager.GetString("Msg0538", resourceCulture);
            }
        }
        
        internal static string Msg0539 {
            get {
                return ResourceManager.GetString("Msg0539", resourceCulture);
            }
        }
        
        internal static string Msg0540 {
            get {
                return ResourceManager.GetString("Msg0540", resourceCulture);
            }
        }
        
        internal static string Msg0541 {
            get {
                return ResourceManager.GetString("Msg0541", resourceCulture);
            }
        }
        
        internal static string Msg0542 {
            get {
                return ResourceManager.GetString("Msg0542", resourceCulture);
            }
        }
        
        internal static string Msg0543 {
            get {
                return ResourceManager.GetString("Msg0543", resourceCulture);
            }
        }
        
        internal static string Msg0544 {
            get {
                return ResourceManager.GetString("Msg0544", resourceCulture);
            }
        }
        
        internal static string Msg0545 {
            get {
                return ResourceManager.GetString("Msg0545", resourceCulture);
            }
        }
        
        internal static string Msg0546 {
            get {
                return ResourceManager.GetString("Msg0546", resourceCulture);
            }
        }
        
        internal static string Msg0547 {
            get {
                return ResourceManager.GetString("Msg0547", resourceCulture);
            }
        }
        
        internal static string Msg0548 {
            get {
                return ResourceManager.GetString("Msg0548", resourceCulture);
            }
        }
        
        internal static string Msg0549 {
            get {
                return ResourceManager.GetString("Msg0549", resourceCulture);
            }
        }
        
        internal static string Msg0550 {
            get {
                return ResourceManager.GetString("Msg0550", resourceCulture);
            }
        }
        
        internal static string Msg0551 {
            get {
                return ResourceManager.GetString("Msg0551", resourceCulture);
            }
        }
        
        internal static string Msg0552 {
            get {
                return ResourceManager.GetString("Msg0552", resourceCulture);
            }
        }
        
        internal static string Msg0553 {
            get {
                return ResourceManager.GetString("Msg0553", resourceCulture);
            }
        }
        
        internal static string Msg0554 {
            get {
                return ResourceManager.GetString("Msg0554", resourceCulture);
            }
        }
        
        internal static string Msg0555 {
            get {
                return ResourceManager.GetString("Msg0555", resourceCulture);
            }
        }
        
        internal static string Msg0556 {
            get {
                return ResourceManager.GetString("Msg0556", resourceCulture);
            }
        }
        
        internal static string Msg0557 {
            get {
                return ResourceManager.GetString("Msg0557", resourceCulture);
            }
        }
        
        internal static string Msg0558 {
            get {
                return ResourceManager.GetString("Msg0558", resourceCulture);
            }
        }
        
        internal static string Msg0559 {
            get {
                return ResourceManager.GetString("Msg0559", resourceCulture);
            }
        }
        
        internal static string Msg0560 {
            get {
                return ResourceManager.GetString("Msg0560", resourceCulture);
            }
        }
        
        internal static string Msg0561 {
            get {
                return ResourceManager.GetString("Msg0561", resourceCulture);
            }
        }
        
        internal static string Msg0562 {
            get {
                return ResourceManager.GetString("Msg0562", resourceCulture);
            }
        }
        
        internal static string Msg0563 {
            get {
                return ResourceManager.GetString("Msg0563", resourceCulture);
            }
        }
        
        internal static string Msg0564 {
            get {
                return ResourceManager.GetString("Msg0564", resourceCulture);
            }
        }
        
        internal static string Msg0565 {
            get {
                return ResourceManager.GetString("Msg0565", resourceCulture);
            }
        }
        
        internal static string Msg0566 {
            get {
                return ResourceManager.GetString("Msg0566", resourceCulture);
            }
        }
        
        internal static string Msg0567 {
            get {
                return ResourceManager.GetString("Msg0567", resourceCulture);
            }
        }
        
        internal static string Msg0568 {
            get {
                return ResourceManager.GetString("Msg0568", resourceCulture);
            }
        }
        
        internal static string Msg0569 {
            get {
                return ResourceManager.GetString("Msg0569", resourceCulture);
            }
        }
        
        internal static string Msg0570 {
            get {
                return ResourceManager.GetString("Msg0570", resourceCulture);
            }
        }
        
        internal static string Msg0571 {
            get {
                return ResourceManager.GetString("Msg0571", resourceCulture);
            }
        }
        
        internal static string Msg0572 {
            get {
                return ResourceManager.GetString("Msg0572", resourceCulture);
            }
        }
        
        internal static string Msg0573 {
            get {
                return ResourceManager.GetString("Msg0573", resourceCulture);
            }
        }
        
        internal static string Msg0574 {
            get {
                return ResourceManager.GetString("Msg0574", resourceCulture);
            }
        }
        
        internal static string Msg0575 {
            get {
                return ResourceManager.GetString("Msg0575", resourceCulture);
            }
        }
        
        internal static string Msg0576 {
            get {
                return ResourceManager.GetString("Msg0576", resourceCulture);
            }
        }
        
        internal static string Msg0577 {
            get {
                return ResourceManager.GetString("Msg0577", resourceCulture);
            }
        }
        
        internal static string Msg0578 {
            get {
                return ResourceManager.GetString("Msg0578", resourceCulture);
            }
        }
        
        internal static string Msg0579 {
            get {
                return ResourceManager.GetString("Msg0579", resourceCulture);
            }
        }
        
        internal static string Msg0580 {
            get {
                return ResourceManager.GetString("Msg0580", resourceCulture);
            }
        }
        
        internal static string Msg0581 {
            get {
                return ResourceManager.GetString("Msg0581", resourceCulture);
            }
        }
        
        internal static string Msg0582 {
            get {
                return ResourceManager.GetString("Msg0582", resourceCulture);
            }
        }
        
        internal static string Msg0583 {
            get {
                return ResourceManager.GetString("Msg0583", resourceCulture);
            }
        }
        
        internal static string Msg0584 {
            get {
                return ResourceManager.GetString("Msg0584", resourceCulture);
            }
        }
        
        internal static string Msg0585 {
            get {
                return ResourceManager.GetString("Msg0585", resourceCulture);
            }
        }
        
        internal static string Msg0586 {
            get {
                return ResourceManager.GetString("Msg0586", resourceCulture);
            }
        }
        
        internal static string Msg0587 {
            get {
                return ResourceManager.GetString("Msg0587", resourceCulture);
            }
        }
        
        internal static string Msg0588 {
            get {
                return ResourceManager.GetString("Msg0588", resourceCulture);
            }
        }
        
        internal static string Msg0589 {
            get {
                return ResourceManager.GetString("Msg0589", resourceCulture);
            }
        }
        
        internal static string Msg0590 {
            get {
                return ResourceManager.GetString("Msg0590", resourceCulture);
            }
        }
        
        internal static string Msg0591 {
            get {
                return ResourceManager.GetString("Msg0591", resourceCulture);
            }
        }
        
        internal static string Msg0592 {
            get {
                return ResourceManager.GetString("Msg0592", resourceCulture);
            }
        }
        
        internal static string Msg0593 {
            get {
                return ResourceManager.GetString("Msg0593", resourceCulture);
            }
        }
        
        internal static string Msg0594 {
            get {
                return ResourceManager.GetString("Msg0594", resourceCulture);
            }
        }
        
        internal static string Msg0595 {
            get {
                return ResourceManager.GetString("Msg0595", resourceCulture);
            }
        }
        
        internal static string Msg0596 {
            get {
                return ResourceManager.GetString("Msg0596", resourceCulture);
            }
        }
        
        internal static string Msg0597 {
            get {
                return ResourceManager.GetString("Msg0597", resourceCulture);
            }
        }
        
        internal static string Msg0598 {
            get {
                return ResourceManager.GetString("Msg0598", resourceCulture);
            }
        }
        
        internal static string Msg0599 {
            get {
                return ResourceManager.GetString("Msg0599", resourceCulture);
            }
        }
        
        internal static string Msg0600 {
            get {
                return ResourceManager.GetString("Msg0600", resourceCulture);
            }
        }
        
        internal static string Msg0601 {
            get {
                return ResourceManager.GetString("Msg0601", resourceCulture);
            }
        }
        
        internal static string Msg0602 {
            get {
                return ResourceManager.GetString("Msg0602", resourceCulture);
            }
        }
        
        internal static string Msg0603 {
            get {
                return ResourceManager.GetString("Msg0603", resourceCulture);
            }
        }
        
        internal static string Msg0604 {
            get {
                return ResourceManager.GetString("Msg0604", resourceCulture);
            }
        }
        
        internal static string Msg0605 {
            get {
                return ResourceManager.GetString("Msg0605", resourceCulture);
            }
        }
        
        internal static string Msg0606 {
            get {
                return ResourceManager.GetString("Msg0606", resourceCulture);
            }
        }
        
        internal static string Msg0607 {
            get {
                return ResourceManager.GetString("Msg0607", resourceCulture);
            }
        }
        
        internal static string Msg0608 {
            get {
                return ResourceManager.GetString("Msg0608", resourceCulture);
            }
        }
        
        internal static string Msg0609 {
            get {
                return ResourceManager.GetString("Msg0609", resourceCulture);
            }
        }
        
        internal static string Msg0610 {
            get {
                return ResourceManager.GetString("Msg0610", resourceCulture);
            }
        }
        
        internal static string Msg0611 {
            get {
                return ResourceManager.GetString("Msg0611", resourceCulture);
            }
        }
        
        internal static string Msg0612 {
            get {
                return ResourceManager.GetString("Msg0612", resourceCulture);
            }
        }
        
        internal static string Msg0613 {
            get {
                return ResourceManager.GetString("Msg0613", resourceCulture);
            }
        }
        
        internal static string Msg0614 {
            get {
                return ResourceManager.GetString("Msg0614", resourceCulture);
            }
        }
        
        internal static string Msg0615 {
            get {
                return ResourceManager.GetString("Msg0615", resourceCulture);
            }
        }
        
        internal static string Msg0616 {
            get {
                return ResourceManager.GetString("Msg0616", resourceCulture);
            }
        }
        
        internal static string Msg0617 {
            get {
                return ResourceManager.GetString("Msg0617", resourceCulture);
            }
        }
        
        internal static string Msg0618 {
            get {
                return ResourceManager.GetString("Msg0618", resourceCulture);
            }
        }
        
        internal static string Msg0619 {
            get {
                return ResourceManager.GetString("Msg0619", resourceCulture);
            }
        }
        
        internal static string Msg0620 {
            get {
                return ResourceManager.GetString("Msg0620", resourceCulture);
            }
        }
        
        internal static string Msg0621 {
            get {
                return ResourceManager.GetString("Msg0621", resourceCulture);
            }
        }
        
        internal static string Msg0622 {
            get {
                return ResourceManager.GetString("Msg0622", resourceCulture);
            }
        }
        
        internal static string Msg0623 {
            get {
                return ResourceManager.GetString("Msg0623", resourceCulture);
            }
        }
        
        internal static string Msg0624 {
            get {
                return ResourceManager.GetString("Msg0624", resourceCulture);
            }
        }
        
        internal static string Msg0625 {
            get {
                return ResourceManager.GetString("Msg0625", resourceCulture);
            }
        }
        
        internal static string Msg0626 {
            get {
                return ResourceManager.GetString("Msg0626", resourceCulture);
            }
        }
        
        internal static string Msg0627 {
            get {
                return ResourceManager.GetString("Msg0627", resourceCulture);
            }
        }
        
        internal static string Msg0628 {
            get {
                return ResourceManager.GetString("Msg0628", resourceCulture);
            }
        }
        
        internal static string Msg0629 {
            get {
                return ResourceManager.GetString("Msg0629", resourceCulture);
            }
        }
        
        internal static string Msg0630 {
            get {
                return ResourceManager.GetString("Msg0630", resourceCulture);
            }
        }
        
        internal static string Msg0631 {
            get {
                return ResourceManager.GetString("Msg0631", resourceCulture);
            }
        }
        
        internal static string Msg0632 {
            get {
                return ResourceManager.GetString("Msg0632", resourceCulture);
            }
        }
        
        internal static string Msg0633 {
            get {
                return ResourceManager.GetString("Msg0633", resourceCulture);
            }
        }
        
        internal static string Msg0634 {
            get {
                return ResourceManager.GetString("Msg0634", resourceCulture);
            }
        }
        
        internal static string Msg0635 {
            get {
                return ResourceManager.GetString("Msg0635", resourceCulture);
            }
        }
        
        internal static string Msg0636 {
            get {
                return ResourceManager.GetString("Msg0636", resourceCulture);
            }
        }
        
        internal static string Msg0637 {
            get {
                return ResourceManager.GetString("Msg0637", resourceCulture);
            }
        }
        
        internal static string Msg0638 {
            get {
                return ResourceManager.GetString("Msg0638", resourceCulture);
            }
        }
        
        internal static string Msg0639 {
            get {
                return ResourceManager.GetString("Msg0639", resourceCulture);
            }
        }
        
        internal static string Msg0640 {
            get {
                return ResourceManager.GetString("Msg0640", resourceCulture);
            }
        }
        
        internal static string Msg0641 {
            get {
                return ResourceManager.GetString("Msg0641", resourceCulture);
            }
        }
        
        internal static string Msg0642 {
            get {
                return ResourceManager.GetString("Msg0642", resourceCulture);
            }
        }
        
        internal static string Msg0643 {
            get {
                return ResourceManager.GetString("Msg0643", resourceCulture);
            }
        }
        
        internal static string Msg0644 {
            get {
                return ResourceManager.GetString("Msg0644", resourceCulture);
            }
        }
        
        internal static string Msg0645 {
            get {
                return ResourceManager.GetString("Msg0645", resourceCulture);
            }
        }
        
        internal static string Msg0646 {
            get {
                return ResourceManager.GetString("Msg0646", resourceCulture);
            }
        }
        
        internal static string Msg0647 {
            get {
                return ResourceManager.GetString("Msg0647", resourceCulture);
            }
        }
        
        internal static string Msg0648 {
            get {
                return ResourceManager.GetString("Msg0648", resourceCulture);
            }
        }
        
        internal static string Msg0649 {
            get {
                return ResourceManager.GetString("Msg0649", resourceCulture);
            }
        }
        
        internal static string Msg0650 {
            get {
                return ResourceManager.GetString("Msg0650", resourceCulture);
            }
        }
        
        internal static string Msg0651 {
            get {
                return ResourceManager.GetString("Msg0651", resourceCulture);
            }
        }
        
        internal static string Msg0652 {
            get {
                return ResourceManager.GetString("Msg0652", resourceCulture);
            }
        }
        
        internal static string Msg0653 {
            get {
                return ResourceManager.GetString("Msg0653", resourceCulture);
            }
        }
        
        internal static string Msg0654 {
            get {
                return ResourceManager.GetString("Msg0654", resourceCulture);
            }
        }
        
        internal static string Msg0655 {
            get {
                return ResourceManager.GetString("Msg0655", resourceCulture);
            }
        }
        
        internal static string Msg0656 {
            get {
                return ResourceManager.GetString("Msg0656", resourceCulture);
            }
        }
        
        internal static string Msg0657 {
            get {
                return ResourceManager.GetString("Msg0657", resourceCulture);
            }
        }
        
        internal static string Msg0658 {
            get {
                return ResourceManager.GetString("Msg0658", resourceCulture);
            }
        }
        
        internal static string Msg0659 {
            get {
                return ResourceManager.GetString("Msg0659", resourceCulture);
            }
        }
        
        internal static string Msg0660 {
            get {
                return ResourceManager.GetString("Msg0660", resourceCulture);
            }
        }
        
        internal static string Msg0661 {
            get {
                return ResourceManager.GetString("Msg0661", resourceCulture);
            }
        }
        
        internal static string Msg0662 {
            get {
                return ResourceManager.GetString("Msg0662", resourceCulture);
            }
        }
        
        internal static string Msg0663 {
            get {
                return ResourceManager.GetString("Msg0663", resourceCulture);
            }
        }
        
        internal static string Msg0664 {
            get {
                return ResourceManager.GetString("Msg0664", resourceCulture);
            }
        }
        
        internal static string Msg0665 {
            get {
                return ResourceManager.GetString("Msg0665", resourceCulture);
            }
        }
        
        internal static string Msg0666 {
            get {
                return ResourceManager.GetString("Msg0666", resourceCulture);
            }
        }
        
        internal static string Msg0667 {
            get {
                return ResourceManager.GetString("Msg0667", resourceCulture);
            }
        }
        
        internal static string Msg0668 {
            get {
                return ResourceManager.GetString("Msg0668", resourceCulture);
            }
        }
        
        internal static string Msg0669 {
            get {
                return ResourceManager.GetString("Msg0669", resourceCulture);
            }
        }
        
        internal static string Msg0670 {
            get {
                return ResourceManager.GetString("Msg0670", resourceCulture);
            }
        }
        
        internal static string Msg0671 {
            get {
                return ResourceManager.GetString("Msg0671", resourceCulture);
            }
        }
        
        internal static string Msg0672 {
            get {
                return ResourceManager.GetString("Msg0672", resourceCulture);
            }
        }
        
        internal static string Msg0673 {
            get {
                return ResourceManager.GetString("Msg0673", resourceCulture);
            }
        }
        
        internal static string Msg0674 {
            get {
                return ResourceManager.GetString("Msg0674", resourceCulture);
            }
        }
        
        internal static string Msg0675 {
            get {
                return ResourceManager.GetString("Msg0675", resourceCulture);
            }
        }
        
        internal static string Msg0676 {
            get {
                return ResourceManager.GetString("Msg0676", resourceCulture);
            }
        }
        
        internal static string Msg0677 {
            get {
                return ResourceManager.GetString("Msg0677", resourceCulture);
            }
        }
        
        internal static string Msg0678 {
            get {
                return ResourceManager.GetString("Msg0678", resourceCulture);
            }
        }
        
        internal static string Msg0679 {
            get {
                return ResourceManager.GetString("Msg0679", resourceCulture);
            }
        }
        
        internal static string Msg0680 {
            get {
                return ResourceManager.GetString("Msg0680", resourceCulture);
            }
        }
        
        internal static string Msg0681 {
            get {
                return ResourceManager.GetString("Msg0681", resourceCulture);
            }
        }
        
        internal static string Msg0682 {
            get {
                return ResourceManager.GetString("Msg0682", resourceCulture);
            }
        }
        
        internal static string Msg0683 {
            get {
                return ResourceManager.GetString("Msg0683", resourceCulture);
            }
        }
        
        internal static string Msg0684 {
            get {
                return ResourceManager.GetString("Msg0684", resourceCulture);
            }
        }
        
        internal static string Msg0685 {
            get {
                return ResourceManager.GetString("Msg0685", resourceCulture);
            }
        }
        
        internal static string Msg0686 {
            get {
                return ResourceManager.GetString("Msg0686", resourceCulture);
            }
        }
        
        internal static string Msg0687 {
            get {
                return ResourceManager.GetString("Msg0687", resourceCulture);
            }
        }
        
        internal static string Msg0688 {
            get {
                return ResourceManager.GetString("Msg0688", resourceCulture);
            }
        }
        
        internal static string Msg0689 {
            get {
                return ResourceManager.GetString("Msg0689", resourceCulture);
            }
        }
        
        internal static string Msg0690 {
            get {
                return ResourceManager.GetString("Msg0690", resourceCulture);
            }
        }
        
        internal static string Msg0691 {
            get {
                return ResourceManager.GetString("Msg0691", resourceCulture);
            }
        }
        
        internal static string Msg0692 {
            get {
                return ResourceManager.GetString("Msg0692", resourceCulture);
            }
        }
        
        internal static string Msg0693 {
            get {
                return ResourceManager.GetString("Msg0693", resourceCulture);
            }
        }
        
        internal static string Msg0694 {
            get {
                return ResourceManager.GetString("Msg0694", resourceCulture);
            }
        }
        
        internal static string Msg0695 {
            get {
                return ResourceManager.GetString("Msg0695", resourceCulture);
            }
        }
        
        internal static string Msg0696 {
            get {
                return ResourceManager.GetString("Msg0696", resourceCulture);
            }
        }
        
        internal static string Msg0697 {
            get {
                return ResourceManager.GetString("Msg0697", resourceCulture);
            }
        }
        
        internal static string Msg0698 {
            get {
                return ResourceManager.GetString("Msg0698", resourceCulture);
            }
        }
        
        internal static string Msg0699 {
            get {
                return ResourceManager.GetString("Msg0699", resourceCulture);
            }
        }
        
        internal static string Msg0700 {
            get {
                return ResourceManager.GetString("Msg0700", resourceCulture);
            }
        }
        
        internal static string Msg0701 {
            get {
                return ResourceManager.GetString("Msg0701", resourceCulture);
            }
        }
        
        internal static string Msg0702 {
            get {
                return ResourceManager.GetString("Msg0702", resourceCulture);
            }
        }
        
        internal static string Msg0703 {
            get {
                return ResourceManager.GetString("Msg0703", resourceCulture);
            }
        }
        
        internal static string Msg0704 {
            get {
                return ResourceManager.GetString("Msg0704", resourceCulture);
            }
        }
        
        internal static string Msg0705 {
            get {
                return ResourceManager.GetString("Msg0705", resourceCulture);
            }
        }
        
        internal static string Msg0706 {
            get {
                return ResourceManager.GetString("Msg0706", resourceCulture);
            }
        }
        
        internal static string Msg0707 {
            get {
                return ResourceManager.GetString("Msg0707", resourceCulture);
            }
        }
        
        internal static string Msg0708 {
            get {
                return ResourceManager.GetString("Msg0708", resourceCulture);
            }
        }
        
        internal static string Msg0709 {
            get {
                return ResourceManager.GetString("Msg0709", resourceCulture);
            }
        }
        
        internal static string Msg0710 {
            get {
                return ResourceManager.GetString("Msg0710", resourceCulture);
            }
        }
        
        internal static string Msg0711 {
            get {
                return ResourceManager.GetString("Msg0711", resourceCulture);
            }
        }
        
        internal static string Msg0712 {
            get {
                return ResourceManager.GetString("Msg0712", resourceCulture);
            }
        }
        
        internal static string Msg0713 {
            get {
                return ResourceManager.GetString("Msg0713", resourceCulture);
            }
        }
        
        internal static string Msg0714 {
            get {
                return ResourceManager.GetString("Msg0714", resourceCulture);
            }
        }
        
        internal static string Msg0715 {
            get {
                return ResourceManager.GetString("Msg0715", resourceCulture);
            }
        }
        
        internal static string Msg0716 {
            get {
                return ResourceManager.GetString("Msg0716", resourceCulture);
            }
        }
        
        internal static string Msg0717 {
            get {
                return ResourceManager.GetString("Msg0717", resourceCulture);
            }
        }
        
        internal static string Msg0718 {
            get {
                return ResourceManager.GetString("Msg0718", resourceCulture);
            }
        }
        
        internal static string Msg0719 {
            get {
                return ResourceManager.GetString("Msg0719", resourceCulture);
            }
        }
        
        internal static string Msg0720 {
            get {
                return ResourceManager.GetString("Msg0720", resourceCulture);
            }
        }
        
        internal static string Msg0721 {
            get {
                return ResourceManager.GetString("Msg0721", resourceCulture);
            }
        }
        
        internal static string Msg0722 {
            get {
                return ResourceManager.GetString("Msg0722", resourceCulture);
            }
        }
        
        internal static string Msg0723 {
            get {
                return ResourceManager.GetString("Msg0723", resourceCulture);
            }
        }
        
        internal static string Msg0724 {
            get {
                return ResourceManager.GetString("Msg0724", resourceCulture);
            }
        }
        
        internal static string Msg0725 {
            get {
                return ResourceManager.GetString("Msg0725", resourceCulture);
            }
        }
        
        internal static string Msg0726 {
            get {
                return ResourceManager.GetString("Msg0726", resourceCulture);
            }
        }
        
        internal static string Msg0727 {
            get {
                return ResourceManager.GetString("Msg0727", resourceCulture);
            }
        }
        
        internal static string Msg0728 {
            get {
                return ResourceManager.GetString("Msg0728", resourceCulture);
            }
        }
        
        internal static string Msg0729 {
            get {
                return ResourceManager.GetString("Msg0729", resourceCulture);
            }
        }
        
        internal static string Msg0730 {
            get {
                return ResourceManager.GetString("Msg0730", resourceCulture);
            }
        }
        
        internal static string Msg0731 {
            get {
                return ResourceManager.GetString("Msg0731", resourceCulture);
            }
        }
        
        internal static string Msg0732 {
            get {
                return ResourceManager.GetString("Msg0732", resourceCulture);
            }
        }
        
        internal static string Msg0733 {
            get {
                return ResourceManager.GetString("Msg0733", resourceCulture);
            }
        }
        
        internal static string Msg0734 {
            get {
                return ResourceManager.GetString("Msg0734", resourceCulture);
            }
        }
        
        internal static string Msg0735 {
            get {
                return ResourceManager.GetString("Msg0735", resourceCulture);
            }
        }
        
        internal static string Msg0736 {
            get {
                return ResourceManager.GetString("Msg0736", resourceCulture);
            }
        }
        
        internal static string Msg0737 {
            get {
                return ResourceManager.GetString("Msg0737", resourceCulture);
            }
        }
        
        internal static string Msg0738 {
            get {
                return ResourceManager.GetString("Msg0738", resourceCulture);
            }
        }
        
        internal static string Msg0739 {
            get {
                return ResourceManager.GetString("Msg0739", resourceCulture);
            }
        }
        
        internal static string Msg0740 {
            get {
                return ResourceManager.GetString("Msg0740", resourceCulture);
            }
        }
        
        internal static string Msg0741 {
            get {
                return ResourceManager.GetString("Msg0741", resourceCulture);
            }
        }
        
        internal static string Msg0742 {
            get {
                return ResourceManager.GetString("Msg0742", resourceCulture);
            }
        }
        
        internal static string Msg0743 {
            get {
                return ResourceManager.GetString("Msg0743", resourceCulture);
            }
        }
        
        internal static string Msg0744 {
            get {
                return ResourceManager.GetString("Msg0744", resourceCulture);
            }
        }
        
        internal static string Msg0745 {
            get {
                return ResourceManager.GetString("Msg0745", resourceCulture);
            }
        }
        
        internal static string Msg0746 {
            get {
                return ResourceManager.GetString("Msg0746", resourceCulture);
            }
        }
        
        internal static string Msg0747 {
            get {
                return ResourceManager.GetString("Msg0747", resourceCulture);
            }
        }
        
        internal static string Msg0748 {
            get {
                return ResourceManager.GetString("Msg0748", resourceCulture);
            }
        }
        
        internal static string Msg0749 {
            get {
                return ResourceManager.GetString("Msg0749", resourceCulture);
            }
        }
        
        internal static string Msg0750 {
            get {
                return ResourceManager.GetString("Msg0750", resourceCulture);
            }
        }
        
        internal static string Msg0751 {
            get {
                return ResourceManager.GetString("Msg0751", resourceCulture);
            }
        }
        
        internal static string Msg0752 {
            get {
                return ResourceManager.GetString("Msg0752", resourceCulture);
            }
        }
        
        internal static string Msg0753 {
            get {
                return ResourceManager.GetString("Msg0753", resourceCulture);
            }
        }
        
        internal static string Msg0754 {
            get {
                return ResourceManager.GetString("Msg0754", resourceCulture);
            }
        }
        
        internal static string Msg0755 {
            get {
                return ResourceManager.GetString("Msg0755", resourceCulture);
            }
        }
        
        internal static string Msg0756 {
            get {
                return ResourceManager.GetString("Msg0756", resourceCulture);
            }
        }
        
        internal static string Msg0757 {
            get {
                return ResourceManager.GetString("Msg0757", resourceCulture);
            }
        }
        
        internal static string Msg0758 {
            get {
                return ResourceManager.GetString("Msg0758", resourceCulture);
            }
        }
        
        internal static string Msg0759 {
            get {
                return ResourceManager.GetString("Msg0759", resourceCulture);
            }
        }
        
        internal static string Msg0760 {
            get {
                return ResourceManager.GetString("Msg0760", resourceCulture);
            }
        }
        
        internal static string Msg0761 {
            get {
                return ResourceManager.GetString("Msg0761", resourceCulture);
            }
        }
        
        internal static string Msg0762 {
            get {
                return ResourceManager.GetString("Msg0762", resourceCulture);
            }
        }
        
        internal static string Msg0763 {
            get {
                return ResourceManager.GetString("Msg0763", resourceCulture);
            }
        }
        
        internal static string Msg0764 {
            get {
                return ResourceManager.GetString("Msg0764", resourceCulture);
            }
        }
        
        internal static string Msg0765 {
            get {
                return ResourceManager.GetString("Msg0765", resourceCulture);
            }
        }
        
        internal static string Msg0766 {
            get {
                return ResourceManager.GetString("Msg0766", resourceCulture);
            }
        }
        
        internal static string Msg0767 {
            get {
                return ResourceManager.GetString("Msg0767", resourceCulture);
            }
        }
        
        internal static string Msg0768 {
            get {
                return ResourceManager.GetString("Msg0768", resourceCulture);
            }
        }
        
        internal static string Msg0769 {
            get {
                return ResourceManager.GetString("Msg0769", resourceCulture);
            }
        }
        
        internal static string Msg0770 {
            get {
                return ResourceManager.GetString("Msg0770", resourceCulture);
            }
        }
        
        internal static string Msg0771 {
            get {
                return ResourceManager.GetString("Msg0771", resourceCulture);
            }
        }
        
        internal static string Msg0772 {
            get {
                return ResourceManager.GetString("Msg0772", resourceCulture);
            }
        }
        
        internal static string Msg0773 {
            get {
                return ResourceManager.GetString("Msg0773", resourceCulture);
            }
        }
        
        internal static string Msg0774 {
            get {
                return ResourceManager.GetString("Msg0774", resourceCulture);
            }
        }
        
        internal static string Msg0775 {
            get {
                return ResourceManager.GetString("Msg0775", resourceCulture);
            }
        }
        
        internal static string Msg0776 {
            get {
                return ResourceManager.GetString("Msg0776", resourceCulture);
            }
        }
        
        internal static string Msg0777 {
            get {
                return ResourceManager.GetString("Msg0777", resourceCulture);
            }
        }
        
        internal static string Msg0778 {
            get {
                return ResourceManager.GetString("Msg0778", resourceCulture);
            }
        }
        
        internal static string Msg0779 {
            get {
                return ResourceManager.GetString("Msg0779", resourceCulture);
            }
        }
        
        internal static string Msg0780 {
            get {
                return ResourceManager.GetString("Msg0780", resourceCulture);
            }
        }
        
        internal static string Msg0781 {
            get {
                return ResourceManager.GetString("Msg0781", resourceCulture);
            }
        }
        
        internal static string Msg0782 {
            get {
                return ResourceManager.GetString("Msg0782", resourceCulture);
            }
        }
        
        internal static string Msg0783 {
            get {
                return ResourceManager.GetString("Msg0783", resourceCulture);
            }
        }
        
        internal static string Msg0784 {
            get {
                return ResourceManager.GetString("Msg0784", resourceCulture);
            }
        }
        
        internal static string Msg0785 {
            get {
                return ResourceManager.GetString("Msg0785", resourceCulture);
            }
        }
        
        internal static string Msg0786 {
            get {
                return ResourceManager.GetString("Msg0786", resourceCulture);
            }
        }
        
        internal static string Msg0787 {
            get {
                return ResourceManager.GetString("Msg0787", resourceCulture);
            }
        }
        
        internal static string Msg0788 {
            get {
                return ResourceManager.GetString("Msg0788", resourceCulture);
            }
        }
        
        internal static string Msg0789 {
            get {
                return ResourceManager.GetString("Msg0789", resourceCulture);
            }
        }
        
        internal static string Msg0790 {
            get {
                return ResourceManager.GetString("Msg0790", resourceCulture);
            }
        }
        
        internal static string Msg0791 {
            get {
                return ResourceManager.GetString("Msg0791", resourceCulture);
            }
        }
        
        internal static string Msg0792 {
            get {
                return ResourceManager.GetString("Msg0792", resourceCulture);
            }
        }
        
        internal static string Msg0793 {
            get {
                return ResourceManager.GetString("Msg0793", resourceCulture);
            }
        }
        
        internal static string Msg0794 {
            get {
                return ResourceManager.GetString("Msg0794", resourceCulture);
            }
        }
        
        internal static string Msg0795 {
            get {
                return ResourceManager.GetString("Msg0795", resourceCulture);
            }
        }
        
        internal static string Msg0796 {
            get {
                return ResourceManager.GetString("Msg0796", resourceCulture);
            }
        }
        
        internal static string Msg0797 {
            get {
                return ResourceManager.GetString("Msg0797", resourceCulture);
            }
        }
        
        internal static string Msg0798 {
            get {
                return ResourceManager.GetString("Msg0798", resourceCulture);
            }
        }
        
        internal static string Msg0799 {
            get {
                return ResourceManager.GetString("Msg0799", resourceCulture);
            }
        }
        
        internal static string Msg0800 {
            get {
                return ResourceManager.GetString("Msg0800", resourceCulture);
            }
        }
        
        internal static string Msg0801 {
            get {
                return ResourceManager.GetString("Msg0801", resourceCulture);
            }
        }
        
        internal static string Msg0802 {
            get {
                return ResourceManager.GetString("Msg0802", resourceCulture);
            }
        }
        
        internal static string Msg0803 {
            get {
                return ResourceManager.GetString("Msg0803", resourceCulture);
            }
        }
        
        internal static string Msg0804 {
            get {
                return ResourceManager.GetString("Msg0804", resourceCulture);
            }
        }
        
        internal static string Msg0805 {
            get {
                return ResourceManager.GetString("Msg0805", resourceCulture);
            }
        }
        
        internal static string Msg0806 {
            get {
                return ResourceManager.GetString("Msg0806", resourceCulture);
            }
        }
        
        internal static string Msg0807 {
            get {
                return ResourceManager.GetString("Msg0807", resourceCulture);
            }
        }
        
        internal static string Msg0808 {
            get {
                return ResourceManager.GetString("Msg0808", resourceCulture);
            }
        }
        
        internal static string Msg0809 {
            get {
                return ResourceManager.GetString("Msg0809", resourceCulture);
            }
        }
        
        internal static string Msg0810 {
            get {
                return ResourceManager.GetString("Msg0810", resourceCulture);
            }
        }
        
        internal static string Msg0811 {
            get {
                return ResourceManager.GetString("Msg0811", resourceCulture);
            }
        }
        
        internal static string Msg0812 {
            get {
                return ResourceManager.GetString("Msg0812", resourceCulture);
            }
        }
        
        internal static string Msg0813 {
            get {
                return ResourceManager.GetString("Msg0813", resourceCulture);
            }
        }
        
        internal static string Msg0814 {
            get {
                return ResourceManager.GetString("Msg0814", resourceCulture);
            }
        }
        
        internal static string Msg0815 {
            get {
                return ResourceManager.GetString("Msg0815", resourceCulture);
            }
        }
        
        internal static string Msg0816 {
            get {
                return ResourceManager.GetString("Msg0816", resourceCulture);
            }
        }
        
        internal static string Msg0817 {
            get {
                return ResourceManager.GetString("Msg0817", resourceCulture);
            }
        }
        
        internal static string Msg0818 {
            get {
                return ResourceManager.GetString("Msg0818", resourceCulture);
            }
        }
        
        internal static string Msg0819 {
            get {
                return ResourceManager.GetString("Msg0819", resourceCulture);
            }
        }
        
        internal static string Msg0820 {
            get {
                return ResourceManager.GetString("Msg0820", resourceCulture);
            }
        }
        
        internal static string Msg0821 {
            get {
                return ResourceManager.GetString("Msg0821", resourceCulture);
            }
        }
        
        internal static string Msg0822 {
            get {
                return ResourceManager.GetString("Msg0822", resourceCulture);
            }
        }
        
        internal static string Msg0823 {
            get {
                return ResourceManager.GetString("Msg0823", resourceCulture);
            }
        }
        
        internal static string Msg0824 {
            get {
                return ResourceManager.GetString("Msg0824", resourceCulture);
            }
        }
        
        internal static string Msg0825 {
            get {
                return ResourceManager.GetString("Msg0825", resourceCulture);
            }
        }
        
        internal static string Msg0826 {
            get {
                return ResourceManager.GetString("Msg0826", resourceCulture);
            }
        }
        
        internal static string Msg0827 {
            get {
                return ResourceManager.GetString("Msg0827", resourceCulture);
            }
        }
        
        internal static string Msg0828 {
            get {
                return ResourceManager.GetString("Msg0828", resourceCulture);
            }
        }
        
        internal static string Msg0829 {
            get {
                return ResourceManager.GetString("Msg0829", resourceCulture);
            }
        }
        
        internal static string Msg0830 {
            get {
                return ResourceManager.GetString("Msg0830", resourceCulture);
            }
        }
        
        internal static string Msg0831 {
            get {
                return ResourceManager.GetString("Msg0831", resourceCulture);
            }
        }
        
        internal static string Msg0832 {
            get {
                return ResourceManager.GetString("Msg0832", resourceCulture);
            }
        }
        
        internal static string Msg0833 {
            get {
                return ResourceManager.GetString("Msg0833", resourceCulture);
            }
        }
        
        internal static string Msg0834 {
            get {
                return ResourceManager.GetString("Msg0834", resourceCulture);
            }
        }
        
        internal static string Msg0835 {
            get {
                return ResourceManager.GetString("Msg0835", resourceCulture);
            }
        }
        
        internal static string Msg0836 {
            get {
                return ResourceManager.GetString("Msg0836", resourceCulture);
            }
        }
        
        internal static string Msg0837 {
            get {
                return ResourceManager.GetString("Msg0837", resourceCulture);
            }
        }
        
        internal static string Msg0838 {
            get {
                return ResourceManager.GetString("Msg0838", resourceCulture);
            }
        }
        
        internal static string Msg0839 {
            get {
                return ResourceManager.GetString("Msg0839", resourceCulture);
            }
        }
        
        internal static string Msg0840 {
            get {
                return ResourceManager.GetString("Msg0840", resourceCulture);
            }
        }
        
        internal static string Msg0841 {
            get {
                return ResourceManager.GetString("Msg0841", resourceCulture);
            }
        }
        
        internal static string Msg0842 {
            get {
                return ResourceManager.GetString("Msg0842", resourceCulture);
            }
        }
        
        internal static string Msg0843 {
            get {
                return ResourceManager.GetString("Msg0843", resourceCulture);
            }
        }
        
        internal static string Msg0844 {
            get {
                return ResourceManager.GetString("Msg0844", resourceCulture);
            }
        }
        
        internal static string Msg0845 {
            get {
                return ResourceManager.GetString("Msg0845", resourceCulture);
            }
        }
        
        internal static string Msg0846 {
            get {
                return ResourceManager.GetString("Msg0846", resourceCulture);
            }
        }
        
        internal static string Msg0847 {
            get {
                return ResourceManager.GetString("Msg0847", resourceCulture);
            }
        }
        
        internal static string Msg0848 {
            get {
                return ResourceManager.GetString("Msg0848", resourceCulture);
            }
        }
        
        internal static string Msg0849 {
            get {
                return ResourceManager.GetString("Msg0849", resourceCulture);
            }
        }
        
        internal static string Msg0850 {
            get {
                return ResourceManager.GetString("Msg0850", resourceCulture);
            }
        }
        
        internal static string Msg0851 {
            get {
                return ResourceManager.GetString("Msg0851", resourceCulture);
            }
        }
        
        internal static string Msg0852 {
            get {
                return ResourceManager.GetString("Msg0852", resourceCulture);
            }
        }
        
        internal static string Msg0853 {
            get {
                return ResourceManager.GetString("Msg0853", resourceCulture);
            }
        }
        
        internal static string Msg0854 {
            get {
                return ResourceManager.GetString("Msg0854", resourceCulture);
            }
        }
        
        internal static string Msg0855 {
            get {
                return ResourceManager.GetString("Msg0855", resourceCulture);
            }
        }
        
        internal static string Msg0856 {
            get {
                return ResourceManager.GetString("Msg0856", resourceCulture);
            }
        }
        
        internal static string Msg0857 {
            get {
                return ResourceManager.GetString("Msg0857", resourceCulture);
            }
        }
        
        internal static string Msg0858 {
            get {
                return ResourceManager.GetString("Msg0858", resourceCulture);
            }
        }
        
        internal static string Msg0859 {
            get {
                return ResourceManager.GetString("Msg0859", resourceCulture);
            }
        }
        
        internal static string Msg0860 {
            get {
                return ResourceManager.GetString("Msg0860", resourceCulture);
            }
        }
        
        internal static string Msg0861 {
            get {
                return ResourceManager.GetString("Msg0861", resourceCulture);
            }
        }
        
        internal static string Msg0862 {
            get {
                return ResourceManager.GetString("Msg0862", resourceCulture);
            }
        }
        
        internal static string Msg0863 {
            get {
                return ResourceManager.GetString("Msg0863", resourceCulture);
            }
        }
        
        internal static string Msg0864 {
            get {
                return ResourceManager.GetString("Msg0864", resourceCulture);
            }
        }
        
        internal static string Msg0865 {
            get {
                return ResourceManager.GetString("Msg0865", resourceCulture);
            }
        }
        
        internal static string Msg0866 {
            get {
                return ResourceManager.GetString("Msg0866", resourceCulture);
            }
        }
        
        internal static string Msg0867 {
            get {
                return ResourceManager.GetString("Msg0867", resourceCulture);
            }
        }
        
        internal static string Msg0868 {
            get {
                return ResourceManager.GetString("Msg0868", resourceCulture);
            }
        }
        
        internal static string Msg0869 {
            get {
                return ResourceManager.GetString("Msg0869", resourceCulture);
            }
        }
        
        internal static string Msg0870 {
            get {
                return ResourceManager.GetString("Msg0870", resourceCulture);
            }
        }
        
        internal static string Msg0871 {
            get {
                return ResourceManager.GetString("Msg0871", resourceCulture);
            }
        }
        
        internal static string Msg0872 {
            get {
                return ResourceManager.GetString("Msg0872", resourceCulture);
            }
        }
        
        internal static string Msg0873 {
            get {
                return ResourceManager.GetString("Msg0873", resourceCulture);
            }
        }
        
        internal static string Msg0874 {
            get {
                return ResourceManager.GetString("Msg0874", resourceCulture);
            }
        }
        
        internal static string Msg0875 {
            get {
                return ResourceManager.GetString("Msg0875", resourceCulture);
            }
        }
        
        internal static string Msg0876 {
            get {
                return ResourceManager.GetString("Msg0876", resourceCulture);
            }
        }
        
        internal static string Msg0877 {
            get {
                return ResourceManager.GetString("Msg0877", resourceCulture);
            }
        }
        
        internal static string Msg0878 {
            get {
                return ResourceManager.GetString("Msg0878", resourceCulture);
            }
        }
        
        internal static string Msg0879 {
            get {
                return ResourceManager.GetString("Msg0879", resourceCulture);
            }
        }
        
        internal static string Msg0880 {
            get {
                return ResourceManager.GetString("Msg0880", resourceCulture);
            }
        }
        
        internal static string Msg0881 {
            get {
                return ResourceManager.GetString("Msg0881", resourceCulture);
            }
        }
        
        internal static string Msg0882 {
            get {
                return ResourceManager.GetString("Msg0882", resourceCulture);
            }
        }
        
        internal static string Msg0883 {
            get {
                return ResourceManager.GetString("Msg0883", resourceCulture);
            }
        }
        
        internal static string Msg0884 {
            get {
                return ResourceManager.GetString("Msg0884", resourceCulture);
            }
        }
        
        internal static string Msg0885 {
            get {
                return ResourceManager.GetString("Msg0885", resourceCulture);
            }
        }
        
        internal static string Msg0886 {
            get {
                return ResourceManager.GetString("Msg0886", resourceCulture);
            }
        }
        
        internal static string Msg0887 {
            get {
                return ResourceManager.GetString("Msg0887", resourceCulture);
            }
        }
        
        internal static string Msg0888 {
            get {
                return ResourceManager.GetString("Msg0888", resourceCulture);
            }
        }
        
        internal static string Msg0889 {
            get {
                return ResourceManager.GetString("Msg0889", resourceCulture);
            }
        }
        
        internal static string Msg0890 {
            get {
                return ResourceManager.GetString("Msg0890", resourceCulture);
            }
        }
        
        internal static string Msg0891 {
            get {
                return ResourceManager.GetString("Msg0891", resourceCulture);
            }
        }
        
        internal static string Msg0892 {
            get {
                return ResourceManager.GetString("Msg0892", resourceCulture);
            }
        }
        
        internal static string Msg0893 {
            get {
                return ResourceManager.GetString("Msg0893", resourceCulture);
            }
        }
        
        internal static string Msg0894 {
            get {
                return ResourceManager.GetString("Msg0894", resourceCulture);
            }
        }
        
        internal static string Msg0895 {
            get {
                return ResourceManager.GetString("Msg0895", resourceCulture);
            }
        }
        
        internal static string Msg0896 {
            get {
                return ResourceManager.GetString("Msg0896", resourceCulture);
            }
        }
        
        internal static string Msg0897 {
            get {
                return ResourceManager.GetString("Msg0897", resourceCulture);
            }
        }
        
        internal static string Msg0898 {
            get {
                return ResourceManager.GetString("Msg0898", resourceCulture);
            }
        }
        
        internal static string Msg0899 {
            get {
                return ResourceManager.GetString("Msg0899", resourceCulture);
            }
        }
        
        internal static string Msg0900 {
            get {
                return ResourceManager.GetString("Msg0900", resourceCulture);
            }
        }
        
        internal static string Msg0901 {
            get {
                return ResourceManager.GetString("Msg0901", resourceCulture);
            }
        }
        
        internal static string Msg0902 {
            get {
                return ResourceManager.GetString("Msg0902", resourceCulture);
            }
        }
        
        internal static string Msg0903 {
            get {
                return ResourceManager.GetString("Msg0903", resourceCulture);
            }
        }
        
        internal static string Msg0904 {
            get {
                return ResourceManager.GetString("Msg0904", resourceCulture);
            }
        }
        
        internal static string Msg0905 {
            get {
                return ResourceManager.GetString("Msg0905", resourceCulture);
            }
        }
        
        internal static string Msg0906 {
            get {
                return ResourceManager.GetString("Msg0906", resourceCulture);
            }
        }
        
        internal static string Msg0907 {
            get {
                return ResourceManager.GetString("Msg0907", resourceCulture);
            }
        }
        
        internal static string Msg0908 {
            get {
                return ResourceManager.GetString("Msg0908", resourceCulture);
            }
        }
        
        internal static string Msg0909 {
            get {
                return ResourceManager.GetString("Msg0909", resourceCulture);
            }
        }
        
        internal static string Msg0910 {
            get {
                return ResourceManager.GetString("Msg0910", resourceCulture);
            }
        }
        
        internal static string Msg0911 {
            get {
                return ResourceManager.GetString("Msg0911", resourceCulture);
            }
        }
        
        internal static string Msg0912 {
            get {
                return ResourceManager.GetString("Msg0912", resourceCulture);
            }
        }
        
        internal static string Msg0913 {
            get {
                return ResourceManager.GetString("Msg0913", resourceCulture);
            }
        }
        
        internal static string Msg0914 {
            get {
                return ResourceManager.GetString("Msg0914", resourceCulture);
            }
        }
        
        internal static string Msg0915 {
            get {
                return ResourceManager.GetString("Msg0915", resourceCulture);
            }
        }
        
        internal static string Msg0916 {
            get {
                return ResourceManager.GetString("Msg0916", resourceCulture);
            }
        }
        
        internal static string Msg0917 {
            get {
                return ResourceManager.GetString("Msg0917", resourceCulture);
            }
        }
        
        internal static string Msg0918 {
            get {
                return ResourceManager.GetString("Msg0918", resourceCulture);
            }
        }
        
        internal static string Msg0919 {
            get {
                return ResourceManager.GetString("Msg0919", resourceCulture);
            }
        }
        
        internal static string Msg0920 {
            get {
                return ResourceManager.GetString("Msg0920", resourceCulture);
            }
        }
        
        internal static string Msg0921 {
            get {
                return ResourceManager.GetString("Msg0921", resourceCulture);
            }
        }
        
        internal static string Msg0922 {
            get {
                return ResourceManager.GetString("Msg0922", resourceCulture);
            }
        }
        
        internal static string Msg0923 {
            get {
                return ResourceManager.GetString("Msg0923", resourceCulture);
            }
        }
        
        internal static string Msg0924 {
            get {
                return ResourceManager.GetString("Msg0924", resourceCulture);
            }
        }
        
        internal static string Msg0925 {
            get {
                return ResourceManager.GetString("Msg0925", resourceCulture);
            }
        }
        
        internal static string Msg0926 {
            get {
                return ResourceManager.GetString("Msg0926", resourceCulture);
            }
        }
        
        internal static string Msg0927 {
            get {
                return ResourceManager.GetString("Msg0927", resourceCulture);
            }
        }
        
        internal static string Msg0928 {
            get {
                return ResourceManager.GetString("Msg0928", resourceCulture);
            }
        }
        
        internal static string Msg0929 {
            get {
                return ResourceManager.GetString("Msg0929", resourceCulture);
            }
        }
        
        internal static string Msg0930 {
            get {
                return ResourceManager.GetString("Msg0930", resourceCulture);
            }
        }
        
        internal static string Msg0931 {
            get {
                return ResourceManager.GetString("Msg0931", resourceCulture);
            }
        }
        
        internal static string Msg0932 {
            get {
                return ResourceManager.GetString("Msg0932", resourceCulture);
            }
        }
        
        internal static string Msg0933 {
            get {
                return ResourceManager.GetString("Msg0933", resourceCulture);
            }
        }
        
        internal static string Msg0934 {
            get {
                return ResourceManager.GetString("Msg0934", resourceCulture);
            }
        }
        
        internal static string Msg0935 {
            get {
                return ResourceManager.GetString("Msg0935", resourceCulture);
            }
        }
        
        internal static string Msg0936 {
            get {
                return ResourceManager.GetString("Msg0936", resourceCulture);
            }
        }
        
        internal static string Msg0937 {
            get {
                return ResourceManager.GetString("Msg0937", resourceCulture);
            }
        }
        
        internal static string Msg0938 {
            get {
                return ResourceManager.GetString("Msg0938", resourceCulture);
            }
        }
        
        internal static string Msg0939 {
            get {
                return ResourceManager.GetString("Msg0939", resourceCulture);
            }
        }
        
        internal static string Msg0940 {
            get {
                return ResourceManager.GetString("Msg0940", resourceCulture);
            }
        }
        
        internal static string Msg0941 {
            get {
                return ResourceManager.GetString("Msg0941", resourceCulture);
            }
        }
        
        internal static string Msg0942 {
            get {
                return ResourceManager.GetString("Msg0942", resourceCulture);
            }
        }
        
        internal static string Msg0943 {
            get {
                return ResourceManager.GetString("Msg0943", resourceCulture);
            }
        }
        
        internal static string Msg0944 {
            get {
                return ResourceManager.GetString("Msg0944", resourceCulture);
            }
        }
        
        internal static string Msg0945 {
            get {
                return ResourceManager.GetString("Msg0945", resourceCulture);
            }
        }
        
        internal static string Msg0946 {
            get {
                return ResourceManager.GetString("Msg0946", resourceCulture);
            }
        }
        
        internal static string Msg0947 {
            get {
                return ResourceManager.GetString("Msg0947", resourceCulture);
            }
        }
        
        internal static string Msg0948 {
            get {
                return ResourceManager.GetString("Msg0948", resourceCulture);
            }
        }
        
        internal static string Msg0949 {
            get {
                return ResourceManager.GetString("Msg0949", resourceCulture);
            }
        }
        
        internal static string Msg0950 {
            get {
                return ResourceManager.GetString("Msg0950", resourceCulture);
            }
        }
        
        internal static string Msg0951 {
            get {
                return ResourceManager.GetString("Msg0951", resourceCulture);
            }
        }
        
        internal static string Msg0952 {
            get {
                return ResourceManager.GetString("Msg0952", resourceCulture);
            }
        }
        
        internal static string Msg0953 {
            get {
                return ResourceManager.GetString("Msg0953", resourceCulture);
            }
        }
        
        internal static string Msg0954 {
            get {
                return ResourceManager.GetString("Msg0954", resourceCulture);
            }
        }
        
        internal static string Msg0955 {
            get {
                return ResourceManager.GetString("Msg0955", resourceCulture);
            }
        }
        
        internal static string Msg0956 {
            get {
                return ResourceManager.GetString("Msg0956", resourceCulture);
            }
        }
        
        internal static string Msg0957 {
            get {
                return ResourceManager.GetString("Msg0957", resourceCulture);
            }
        }
        
        internal static string Msg0958 {
            get {
                return ResourceManager.GetString("Msg0958", resourceCulture);
            }
        }
        
        internal static string Msg0959 {
            get {
                return ResourceManager.GetString("Msg0959", resourceCulture);
            }
        }
        
        internal static string Msg0960 {
            get {
                return ResourceManager.GetString("Msg0960", resourceCulture);
            }
        }
        
        internal static string Msg0961 {
            get {
                return ResourceManager.GetString("Msg0961", resourceCulture);
            }
        }
        
        internal static string Msg0962 {
            get {
                return ResourceManager.GetString("Msg0962", resourceCulture);
            }
        }
        
        internal static string Msg0963 {
            get {
                return ResourceManager.GetString("Msg0963", resourceCulture);
            }
        }
        
        internal static string Msg0964 {
            get {
                return ResourceManager.GetString("Msg0964", resourceCulture);
            }
        }
        
        internal static string Msg0965 {
            get {
                return ResourceManager.GetString("Msg0965", resourceCulture);
            }
        }
        
        internal static string Msg0966 {
            get {
                return ResourceManager.GetString("Msg0966", resourceCulture);
            }
        }
        
        internal static string Msg0967 {
            get {
                return ResourceManager.GetString("Msg0967", resourceCulture);
            }
        }
        
        internal static string Msg0968 {
            get {
                return ResourceManager.GetString("Msg0968", resourceCulture);
            }
        }
        
        internal static string Msg0969 {
            get {
                return ResourceManager.GetString("Msg0969", resourceCulture);
            }
        }
        
        internal static string Msg0970 {
            get {
                return ResourceManager.GetString("Msg0970", resourceCulture);
            }
        }
        
        internal static string Msg0971 {
            get {
                return ResourceManager.GetString("Msg0971", resourceCulture);
            }
        }
        
        internal static string Msg0972 {
            get {
                return ResourceManager.GetString("Msg0972", resourceCulture);
            }
        }
        
        internal static string Msg0973 {
            get {
                return ResourceManager.GetString("Msg0973", resourceCulture);
            }
        }
        
        internal static string Msg0974 {
            get {
                return ResourceManager.GetString("Msg0974", resourceCulture);
            }
        }
        
        internal static string Msg0975 {
            get {
                return ResourceManager.GetString("Msg0975", resourceCulture);
            }
        }
        
        internal static string Msg0976 {
            get {
                return ResourceManager.GetString("Msg0976", resourceCulture);
            }
        }
        
        internal static string Msg0977 {
            get {
                return ResourceManager.GetString("Msg0977", resourceCulture);
            }
        }
        
        internal static string Msg0978 {
            get {
                return ResourceManager.GetString("Msg0978", resourceCulture);
            }
        }
        
        internal static string Msg0979 {
            get {
                return ResourceManager.GetString("Msg0979", resourceCulture);
            }
        }
        
        internal static string Msg0980 {
            get {
                return ResourceManager.GetString("Msg0980", resourceCulture);
            }
        }
        
        internal static string Msg0981 {
            get {
                return ResourceManager.GetString("Msg0981", resourceCulture);
            }
        }
        
        internal static string Msg0982 {
            get {
                return ResourceManager.GetString("Msg0982", resourceCulture);
            }
        }
        
        internal static string Msg0983 {
            get {
                return ResourceManager.GetString("Msg0983", resourceCulture);
            }
        }
        
        internal static string Msg0984 {
            get {
                return ResourceManager.GetString("Msg0984", resourceCulture);
            }
        }
        
        internal static string Msg0985 {
            get {
                return ResourceManager.GetString("Msg0985", resourceCulture);
            }
        }
        
        internal static string Msg0986 {
            get {
                return ResourceManager.GetString("Msg0986", resourceCulture);
            }
        }
        
        internal static string Msg0987 {
            get {
                return ResourceManager.GetString("Msg0987", resourceCulture);
            }
        }
        
        internal static string Msg0988 {
            get {
                return ResourceManager.GetString("Msg0988", resourceCulture);
            }
        }
        
        internal static string Msg0989 {
            get {
                return ResourceManager.GetString("Msg0989", resourceCulture);
            }
        }
        
        internal static string Msg0990 {
            get {
                return ResourceManager.GetString("Msg0990", resourceCulture);
            }
        }
        
        internal static string Msg0991 {
            get {
                return ResourceManager.GetString("Msg0991", resourceCulture);
            }
        }
        
        internal static string Msg0992 {
            get {
                return ResourceManager.GetString("Msg0992", resourceCulture);
            }
        }
        
        internal static string Msg0993 {
            get {
                return ResourceManager.GetString("Msg0993", resourceCulture);
            }
        }
        
        internal static string Msg0994 {
            get {
                return ResourceManager.GetString("Msg0994", resourceCulture);
            }
        }
        
        internal static string Msg0995 {
            get {
                return ResourceManager.GetString("Msg0995", resourceCulture);
            }
        }
        
        internal static string Msg0996 {
            get {
                return ResourceManager.GetString("Msg0996", resourceCulture);
            }
        }
        
        internal static string Msg0997 {
            get {
                return ResourceManager.GetString("Msg0997", resourceCulture);
            }
        }
        
        internal static string Msg0998 {
            get {
                return ResourceManager.GetString("Msg0998", resourceCulture);
            }
        }
        
        internal static string Msg0999 {
            get {
                return ResourceManager.GetString("Msg0999", resourceCulture);
            }
        }
        
        internal static string Msg1000 {
            get {
                return ResourceManager.GetString("Msg1000", resourceCulture);
            }
        }
        
        internal static string Msg1001 {
            get {
                return ResourceManager.GetString("Msg1001", resourceCulture);
            }
        }
        
        internal static string Msg1002 {
            get {
                return ResourceManager.GetString("Msg1002", resourceCulture);
            }
        }
        
        internal static string Msg1003 {
            get {
                return ResourceManager.GetString("Msg1003", resourceCulture);
            }
        }
        
        internal static string Msg1004 {
            get {
                return ResourceManager.GetString("Msg1004", resourceCulture);
            }
        }
        
        internal static string Msg1005 {
            get {
                return ResourceManager.GetString("Msg1005", resourceCulture);
            }
        }
        
        internal static string Msg1006 {
            get {
                return ResourceManager.GetString("Msg1006", resourceCulture);
            }
        }
        
        internal static string Msg1007 {
            get {
                return ResourceManager.GetString("Msg1007", resourceCulture);
            }
        }
        
        internal static string Msg1008 {
            get {
                return ResourceManager.GetString("Msg1008", resourceCulture);
            }
        }
        
        internal static string Msg1009 {
            get {
                return ResourceManager.GetString("Msg1009", resourceCulture);
            }
        }
        
        internal static string Msg1010 {
            get {
                return ResourceManager.GetString("Msg1010", resourceCulture);
            }
        }
        
        internal static string Msg1011 {
            get {
                return ResourceManager.GetString("Msg1011", resourceCulture);
            }
        }
        
        internal static string Msg1012 {
            get {
                return ResourceManager.GetString("Msg1012", resourceCulture);
            }
        }
        
        internal static string Msg1013 {
            get {
                return ResourceManager.GetString("Msg1013", resourceCulture);
            }
        }
        
        internal static string Msg1014 {
            get {
                return ResourceManager.GetString("Msg1014", resourceCulture);
            }
        }
        
        internal static string Msg1015 {
            get {
                return ResourceManager.GetString("Msg1015", resourceCulture);
            }
        }
        
        internal static string Msg1016 {
            get {
                return ResourceManager.GetString("Msg1016", resourceCulture);
            }
        }
        
        internal static string Msg1017 {
            get {
                return ResourceManager.GetString("Msg1017", resourceCulture);
            }
        }
        
        internal static string Msg1018 {
            get {
                return ResourceManager.GetString("Msg1018", resourceCulture);
            }
        }
        
        internal static string Msg1019 {
            get {
                return ResourceManager.GetString("Msg1019", resourceCulture);
            }
        }
        
        internal static string Msg1020 {
            get {
                return ResourceManager.GetString("Msg1020", resourceCulture);
            }
        }
        
        internal static string Msg1021 {
            get {
                return ResourceManager.GetString("Msg1021", resourceCulture);
            }
        }
        
        internal static string Msg1022 {
            get {
                return ResourceManager.GetString("Msg1022", resourceCulture);
            }
        }
        
        internal static string Msg1023 {
            get {
                return ResourceManager.GetString("Msg1023", resourceCulture);
            }
        }
        
        internal static string Msg1024 {
            get {
                return ResourceManager.GetString("Msg1024", resourceCulture);
            }
        }
        
        internal static string Msg1025 {
            get {
                return ResourceManager.GetString("Msg1025", resourceCulture);
            }
        }
        
        internal static string Msg1026 {
            get {
                return ResourceManager.GetString("Msg1026", resourceCulture);
            }
        }
        
        internal static string Msg1027 {
            get {
                return ResourceManager.GetString("Msg1027", resourceCulture);
            }
        }
        
        internal static string Msg1028 {
            get {
                return ResourceManager.GetString("Msg1028", resourceCulture);
            }
        }
        
        internal static string Msg1029 {
            get {
                return ResourceManager.GetString("Msg1029", resourceCulture);
            }
        }
        
        internal static string Msg1030 {
            get {
                return ResourceManager.GetString("Msg1030", resourceCulture);
            }
        }
        
        internal static string Msg1031 {
            get {
                return ResourceManager.GetString("Msg1031", resourceCulture);
            }
        }
        
        internal static string Msg1032 {
            get {
                return ResourceManager.GetString("Msg1032", resourceCulture);
            }
        }
        
        internal static string Msg1033 {
            get {
                return ResourceManager.GetString("Msg1033", resourceCulture);
            }
        }
        
        internal static string Msg1034 {
            get {
                return ResourceManager.GetString("Msg1034", resourceCulture);
            }
        }
        
        internal static string Msg1035 {
            get {
                return ResourceManager.GetString("Msg1035", resourceCulture);
            }
        }
        
        internal static string Msg1036 {
            get {
                return ResourceManager.GetString("Msg1036", resourceCulture);
            }
        }
        
        internal static string Msg1037 {
            get {
                return ResourceManager.GetString("Msg1037", resourceCulture);
            }
        }
        
        internal static string Msg1038 {
            get {
                return ResourceManager.GetString("Msg1038", resourceCulture);
            }
        }
        
        internal static string Msg1039 {
            get {
                return ResourceManager.GetString("Msg1039", resourceCulture);
            }
        }
        
        internal static string Msg1040 {
            get {
                return ResourceManager.GetString("Msg1040", resourceCulture);
            }
        }
        
        internal static string Msg1041 {
            get {
                return ResourceManager.GetString("Msg1041", resourceCulture);
            }
        }
        
        internal static string Msg1042 {
            get {
                return ResourceManager.GetString("Msg1042", resourceCulture);
            }
        }
        
        internal static string Msg1043 {
            get {
                return ResourceManager.GetString("Msg1043", resourceCulture);
            }
        }
        
        internal static string Msg1044 {
            get {
                return ResourceManager.GetString("Msg1044", resourceCulture);
            }
        }
        
        internal static string Msg1045 {
            get {
                return ResourceManager.GetString("Msg1045", resourceCulture);
            }
        }
        
        internal static string Msg1046 {
            get {
                return ResourceManager.GetString("Msg1046", resourceCulture);
            }
        }
        
        internal static string Msg1047 {
            get {
                return ResourceManager.GetString("Msg1047", resourceCulture);
            }
        }
        
        internal static string Msg1048 {
            get {
                return ResourceManager.GetString("Msg1048", resourceCulture);
            }
        }
        
        internal static string Msg1049 {
            get {
                return ResourceManager.GetString("Msg1049", resourceCulture);
            }
        }
        
        internal static string Msg1050 {
            get {
                return ResourceManager.GetString("Msg1050", resourceCulture);
            }
        }
        
        internal static string Msg1051 {
            get {
                return ResourceManager.GetString("Msg1051", resourceCulture);
            }
        }
        
        internal static string Msg1052 {
            get {
                return ResourceManager.GetString("Msg1052", resourceCulture);
            }
        }
        
        internal static string Msg1053 {
            get {
                return ResourceManager.GetString("Msg1053", resourceCulture);
            }
        }
        
        internal static string Msg1054 {
            get {
                return ResourceManager.GetString("Msg1054", resourceCulture);
            }
        }
        
        internal static string Msg1055 {
            get {
                return ResourceManager.GetString("Msg1055", resourceCulture);
            }
        }
        
        internal static string Msg1056 {
            get {
                return ResourceManager.GetString("Msg1056", resourceCulture);
            }
        }
        
        internal static string Msg1057 {
            get {
                return ResourceManager.GetString("Msg1057", resourceCulture);
            }
        }
        
        internal static string Msg1058 {
            get {
                return ResourceManager.GetString("Msg1058", resourceCulture);
            }
        }
        
        internal static string Msg1059 {
            get {
                return ResourceManager.GetString("Msg1059", resourceCulture);
            }
        }
        
        internal static string Msg1060 {
            get {
                return ResourceManager.GetString("Msg1060", resourceCulture);
            }
        }
        
        internal static string Msg1061 {
            get {
                return ResourceManager.GetString("Msg1061", resourceCulture);
            }
        }
        
        internal static string Msg1062 {
            get {
                return ResourceManager.GetString("Msg1062", resourceCulture);
            }
        }
        
        internal static string Msg1063 {
            get {
                return ResourceManager.GetString("Msg1063", resourceCulture);
            }
        }
        
        internal static string Msg1064 {
            get {
                return ResourceManager.GetString("Msg1064", resourceCulture);
            }
        }
        
        internal static string Msg1065 {
            get {
                return ResourceManager.GetString("Msg1065", resourceCulture);
            }
        }
        
        internal static string Msg1066 {
            get {
                return ResourceManager.GetString("Msg1066", resourceCulture);
            }
        }
        
        internal static string Msg1067 {
            get {
                return ResourceManager.GetString("Msg1067", resourceCulture);
            }
        }
        
        internal static string Msg1068 {
            get {
                return ResourceManager.GetString("Msg1068", resourceCulture);
            }
        }
        
        internal static string Msg1069 {
            get {
                return ResourceManager.GetString("Msg1069", resourceCulture);
            }
        }
        
        internal static string Msg1070 {
            get {
                return ResourceManager.GetString("Msg1070", resourceCulture);
            }
        }
        
        internal static string Msg1071 {
            get {
                return ResourceManager.GetString("Msg1071", resourceCulture);
            }
        }
        
        internal static string Msg1072 {
            get {
                return ResourceManager.GetString("Msg1072", resourceCulture);
            }
        }
        
        internal static string Msg1073 {
            get {
                return ResourceManager.GetString("Msg1073", resourceCulture);
            }
        }
        
        internal static string Msg1074 {
            get {
                return ResourceManager.GetString("Msg1074", resourceCulture);
            }
        }
        
        internal static string Msg1075 {
            get {
                return ResourceManager.GetString("Msg1075", resourceCulture);
            }
        }
        
        internal static string Msg1076 {
            get {
                return ResourceManager.GetString("Msg1076", resourceCulture);
            }
        }
        
        internal static string Msg1077 {
            get {
                return ResourceManager.GetString("Msg1077", resourceCulture);
            }
        }
        
        internal static string Msg1078 {
            get {
                return ResourceManager.GetString("Msg1078", resourceCulture);
            }
        }
        
        internal static string Msg1079 {
            get {
                return ResourceManager.GetString("Msg1079", resourceCulture);
            }
        }
        
        internal static string Msg1080 {
            get {
                return ResourceManager.GetString("Msg1080", resourceCulture);
            }
        }
        
        internal static string Msg1081 {
            get {
                return ResourceManager.GetString("Msg1081", resourceCulture);
            }
        }
        
        internal static string Msg1082 {
            get {
                return ResourceManager.GetString("Msg1082", resourceCulture);
            }
        }
        
        internal static string Msg1083 {
            get {
                return ResourceManager.GetString("Msg1083", resourceCulture);
            }
        }
        
        internal static string Msg1084 {
            get {
                return ResourceManager.GetString("Msg1084", resourceCulture);
            }
        }
        
        internal static string Msg1085 {
            get {
                return ResourceManager.GetString("Msg1085", resourceCulture);
            }
        }
        
        internal static string Msg1086 {
            get {
                return ResourceManager.GetString("Msg1086", resourceCulture);
            }
        }
        
        internal static string Msg1087 {
            get {
                return ResourceManager.GetString("Msg1087", resourceCulture);
            }
        }
        
        internal static string Msg1088 {
            get {
                return ResourceManager.GetString("Msg1088", resourceCulture);
            }
        }
        
        internal static string Msg1089 {
            get {
                return ResourceManager.GetString("Msg1089", resourceCulture);
            }
        }
        
        internal static string Msg1090 {
            get {
                return ResourceManager.GetString("Msg1090", resourceCulture);
            }
        }
        
        internal static string Msg1091 {
            get {
                return ResourceManager.GetString("Msg1091", resourceCulture);
            }
        }
        
        internal static string Msg1092 {
            get {
                return ResourceManager.GetString("Msg1092", resourceCulture);
            }
        }
        
        internal static string Msg1093 {
            get {
                return ResourceManager.GetString("Msg1093", resourceCulture);
            }
        }
        
        internal static string Msg1094 {
            get {
                return ResourceManager.GetString("Msg1094", resourceCulture);
            }
        }
        
        internal static string Msg1095 {
            get {
                return ResourceManager.GetString("Msg1095", resourceCulture);
            }
        }
        
        internal static string Msg1096 {
            get {
                return ResourceManager.GetString("Msg1096", resourceCulture);
            }
        }
        
        internal static string Msg1097 {
            get {
                return ResourceManager.GetString("Msg1097", resourceCulture);
            }
        }
        
        internal static string Msg1098 {
            get {
                return ResourceManager.GetString("Msg1098", resourceCulture);
            }
        }
        
        internal static string Msg1099 {
            get {
                return ResourceManager.GetString("Msg1099", resourceCulture);
            }
        }
        
        internal static string Msg1100 {
            get {
                return ResourceManager.GetString("Msg1100", resourceCulture);
            }
        }
        
        internal static string Msg1101 {
            get {
                return ResourceManager.GetString("Msg1101", resourceCulture);
            }
        }
        
        internal static string Msg1102 {
            get {
                return ResourceManager.GetString("Msg1102", resourceCulture);
            }
        }
        
        internal static string Msg1103 {
            get {
                return ResourceManager.GetString("Msg1103", resourceCulture);
            }
        }
        
        internal static string Msg1104 {
            get {
                return ResourceManager.GetString("Msg1104", resourceCulture);
            }
        }
        
        internal static string Msg1105 {
            get {
                return ResourceManager.GetString("Msg1105", resourceCulture);
            }
        }
        
        internal static string Msg1106 {
            get {
                return ResourceManager.GetString("Msg1106", resourceCulture);
            }
        }
        
        internal static string Msg1107 {
            get {
                return ResourceManager.GetString("Msg1107", resourceCulture);
            }
        }
        
        internal static string Msg1108 {
            get {
                return ResourceManager.GetString("Msg1108", resourceCulture);
            }
        }
        
        internal static string Msg1109 {
            get {
                return ResourceManager.GetString("Msg1109", resourceCulture);
            }
        }
        
        internal static string Msg1110 {
            get {
                return ResourceManager.GetString("Msg1110", resourceCulture);
            }
        }
        
        internal static string Msg1111 {
            get {
                return ResourceManager.GetString("Msg1111", resourceCulture);
            }
        }
        
        internal static string Msg1112 {
            get {
                return ResourceManager.GetString("Msg1112", resourceCulture);
            }
        }
        
        internal static string Msg1113 {
            get {
                return ResourceManager.GetString("Msg1113", resourceCulture);
            }
        }
        
        internal static string Msg1114 {
            get {
                return ResourceManager.GetString("Msg1114", resourceCulture);
            }
        }
        
        internal static string Msg1115 {
            get {
                return ResourceManager.GetString("Msg1115", resourceCulture);
            }
        }
        
        internal static string Msg1116 {
            get {
                return ResourceManager.GetString("Msg1116", resourceCulture);
            }
        }
        
        internal static string Msg1117 {
            get {
                return ResourceManager.GetString("Msg1117", resourceCulture);
            }
        }
        
        internal static string Msg1118 {
            get {
                return ResourceManager.GetString("Msg1118", resourceCulture);
            }
        }
        
        internal static string Msg1119 {
            get {
                return ResourceManager.GetString("Msg1119", resourceCulture);
            }
        }
        
        internal static string Msg1120 {
            get {
                return ResourceManager.GetString("Msg1120", resourceCulture);
            }
        }
        
        internal static string Msg1121 {
            get {
                return ResourceManager.GetString("Msg1121", resourceCulture);
            }
        }
        
        internal static string Msg1122 {
            get {
                return ResourceManager.GetString("Msg1122", resourceCulture);
            }
        }
        
        internal static string Msg1123 {
            get {
                return ResourceManager.GetString("Msg1123", resourceCulture);
            }
        }
        
        internal static string Msg1124 {
            get {
                return ResourceManager.GetString("Msg1124", resourceCulture);
            }
        }
        
        internal static string Msg1125 {
            get {
                return ResourceManager.GetString("Msg1125", resourceCulture);
            }
        }
        
        internal static string Msg1126 {
            get {
                return ResourceManager.GetString("Msg1126", resourceCulture);
            }
        }
        
        internal static string Msg1127 {
            get {
                return ResourceManager.GetString("Msg1127", resourceCulture);
            }
        }
        
        internal static string Msg1128 {
            get {
                return ResourceManager.GetString("Msg1128", resourceCulture);
            }
        }
        
        internal static string Msg1129 {
            get {
                return ResourceManager.GetString("Msg1129", resourceCulture);
            }
        }
        
        internal static string Msg1130 {
            get {
                return ResourceManager.GetString("Msg1130", resourceCulture);
            }
        }
        
        internal static string Msg1131 {
            get {
                return ResourceManager.GetString("Msg1131", resourceCulture);
            }
        }
        
        internal static string Msg1132 {
            get {
                return ResourceManager.GetString("Msg1132", resourceCulture);
            }
        }
        
        internal static string Msg1133 {
            get {
                return ResourceManager.GetString("Msg1133", resourceCulture);
            }
        }
        
        internal static string Msg1134 {
            get {
                return ResourceManager.GetString("Msg1134", resourceCulture);
            }
        }
        
        internal static string Msg1135 {
            get {
                return ResourceManager.GetString("Msg1135", resourceCulture);
            }
        }
        
        internal static string Msg1136 {
            get {
                return ResourceManager.GetString("Msg1136", resourceCulture);
            }
        }
        
        internal static string Msg1137 {
            get {
                return ResourceManager.GetString("Msg1137", resourceCulture);
            }
        }
        
        internal static string Msg1138 {
            get {
                return ResourceManager.GetString("Msg1138", resourceCulture);
            }
        }
        
        internal static string Msg1139 {
            get {
                return ResourceManager.GetString("Msg1139", resourceCulture);
            }
        }
        
        internal static string Msg1140 {
            get {
                return ResourceManager.GetString("Msg1140", resourceCulture);
            }
        }
        
        internal static string Msg1141 {
            get {
                return ResourceManager.GetString("Msg1141", resourceCulture);
            }
        }
        
        internal static string Msg1142 {
            get {
                return ResourceManager.GetString("Msg1142", resourceCulture);
            }
        }
        
        internal static string Msg1143 {
            get {
                return ResourceManager.GetString("Msg1143", resourceCulture);
            }
        }
        
        internal static string Msg1144 {
            get {
                return ResourceManager.GetString("Msg1144", resourceCulture);
            }
        }
        
        internal static string Msg1145 {
            get {
                return ResourceManager.GetString("Msg1145", resourceCulture);
            }
        }
        
        internal static string Msg1146 {
            get {
                return ResourceManager.GetString("Msg1146", resourceCulture);
            }
        }
        
        internal static string Msg1147 {
            get {
                return ResourceManager.GetString("Msg1147", resourceCulture);
            }
        }
        
        internal static string Msg1148 {
            get {
                return ResourceManager.GetString("Msg1148", resourceCulture);
            }
        }
        
        internal static string Msg1149 {
            get {
                return ResourceManager.GetString("Msg1149", resourceCulture);
            }
        }
        
        internal static string Msg1150 {
            get {
                return ResourceManager.GetString("Msg1150", resourceCulture);
            }
        }
        
        internal static string Msg1151 {
            get {
                return ResourceManager.GetString("Msg1151", resourceCulture);
            }
        }
        
        internal static string Msg1152 {
            get {
                return ResourceManager.GetString("Msg1152", resourceCulture);
            }
        }
        
        internal static string Msg1153 {
            get {
                return ResourceManager.GetString("Msg1153", resourceCulture);
            }
        }
        
        internal static string Msg1154 {
            get {
                return ResourceManager.GetString("Msg1154", resourceCulture);
            }
        }
        
        internal static string Msg1155 {
            get {
                return ResourceManager.GetString("Msg1155", resourceCulture);
            }
        }
        
        internal static string Msg1156 {
            get {
                return ResourceManager.GetString("Msg1156", resourceCulture);
            }
        }
        
        internal static string Msg1157 {
            get {
                return ResourceManager.GetString("Msg1157", resourceCulture);
            }
        }
        
        internal static string Msg1158 {
            get {
                return ResourceManager.GetString("Msg1158", resourceCulture);
            }
        }
        
        internal static string Msg1159 {
            get {
                return ResourceManager.GetString("Msg1159", resourceCulture);
            }
        }
        
        internal static string Msg1160 {
            get {
                return ResourceManager.GetString("Msg1160", resourceCulture);
            }
        }
        
        internal static string Msg1161 {
            get {
                return ResourceManager.GetString("Msg1161", resourceCulture);
            }
        }
        
        internal static string Msg1162 {
            get {
                return ResourceManager.GetString("Msg1162", resourceCulture);
            }
        }
        
        internal static string Msg1163 {
            get {
                return ResourceManager.GetString("Msg1163", resourceCulture);
            }
        }
        
        internal static string Msg1164 {
            get {
                return ResourceManager.GetString("Msg1164", resourceCulture);
            }
        }
        
        internal static string Msg1165 {
            get {
                return ResourceManager.GetString("Msg1165", resourceCulture);
            }
        }
        
        internal static string Msg1166 {
            get {
                return ResourceManager.GetString("Msg1166", resourceCulture);
            }
        }
        
        internal static string Msg1167 {
            get {
                return ResourceManager.GetString("Msg1167", resourceCulture);
            }
        }
        
        internal static string Msg1168 {
            get {
                return ResourceManager.GetString("Msg1168", resourceCulture);
            }
        }
        
        internal static string Msg1169 {
            get {
                return ResourceManager.GetString("Msg1169", resourceCulture);
            }
        }
        
        internal static string Msg1170 {
            get {
                return ResourceManager.GetString("Msg1170", resourceCulture);
            }
        }
        
        internal static string Msg1171 {
            get {
                return ResourceManager.GetString("Msg1171", resourceCulture);
            }
        }
        
        internal static string Msg1172 {
            get {
                return ResourceManager.GetString("Msg1172", resourceCulture);
            }
        }
        
        internal static string Msg1173 {
            get {
                return ResourceManager.GetString("Msg1173", resourceCulture);
            }
        }
        
        internal static string Msg1174 {
            get {
                return ResourceManager.GetString("Msg1174", resourceCulture);
            }
        }
        
        internal static string Msg1175 {
            get {
                return ResourceManager.GetString("Msg1175", resourceCulture);
            }
        }
        
        internal static string Msg1176 {
            get {
                return ResourceManager.GetString("Msg1176", resourceCulture);
            }
        }
        
        internal static string Msg1177 {
            get {
                return ResourceManager.GetString("Msg1177", resourceCulture);
            }
        }
        
        internal static string Msg1178 {
            get {
                return ResourceManager.GetString("Msg1178", resourceCulture);
            }
        }
        
        internal static string Msg1179 {
            get {
                return ResourceManager.GetString("Msg1179", resourceCulture);
            }
        }
        
        internal static string Msg1180 {
            get {
                return ResourceManager.GetString("Msg1180", resourceCulture);
            }
        }
        
        internal static string Msg1181 {
            get {
                return ResourceManager.GetString("Msg1181", resourceCulture);
            }
        }
        
        internal static string Msg1182 {
            get {
                return ResourceManager.GetString("Msg1182", resourceCulture);
            }
        }
        
        internal static string Msg1183 {
            get {
                return ResourceManager.GetString("Msg1183", resourceCulture);
            }
        }
        
        internal static string Msg1184 {
            get {
                return ResourceManager.GetString("Msg1184", resourceCulture);
            }
        }
        
        internal static string Msg1185 {
            get {
                return ResourceManager.GetString("Msg1185", resourceCulture);
            }
        }
        
        internal static string Msg1186 {
            get {
                return ResourceManager.GetString("Msg1186", resourceCulture);
            }
        }
        
        internal static string Msg1187 {
            get {
                return ResourceManager.GetString("Msg1187", resourceCulture);
            }
        }
        
        internal static string Msg1188 {
            get {
                return ResourceManager.GetString("Msg1188", resourceCulture);
            }
        }
        
        internal static string Msg1189 {
            get {
                return ResourceManager.GetString("Msg1189", resourceCulture);
            }
        }
        
        internal static string Msg1190 {
            get {
                return ResourceManager.GetString("Msg1190", resourceCulture);
            }
        }
        
        internal static string Msg1191 {
            get {
                return ResourceManager.GetString("Msg1191", resourceCulture);
            }
        }
        
        internal static string Msg1192 {
            get {
                return ResourceManager.GetString("Msg1192", resourceCulture);
            }
        }
        
        internal static string Msg1193 {
            get {
                return ResourceManager.GetString("Msg1193", resourceCulture);
            }
        }
        
        internal static string Msg1194 {
            get {
                return ResourceManager.GetString("Msg1194", resourceCulture);
            }
        }
        
        internal static string Msg1195 {
            get {
                return ResourceManager.GetString("Msg1195", resourceCulture);
            }
        }
        
        internal static string Msg1196 {
            get {
                return ResourceManager.GetString("Msg1196", resourceCulture);
            }
        }
        
        internal static string Msg1197 {
            get {
                return ResourceManager.GetString("Msg1197", resourceCulture);
            }
        }
        
        internal static string Msg1198 {
            get {
                return ResourceManager.GetString("Msg1198", resourceCulture);
            }
        }
        
        internal static string Msg1199 {
            get {
                return ResourceManager.GetString("Msg1199", resourceCulture);
            }
        }
        
        internal static string Msg1200 {
            get {
                return ResourceManager.GetString("Msg1200", resourceCulture);
            }
        }
        
        internal static string Msg1201 {
            get {
                return ResourceManager.GetString("Msg1201", resourceCulture);
            }
        }
        
        internal static string Msg1202 {
            get {
                return ResourceManager.GetString("Msg1202", resourceCulture);
            }
        }
        
        internal static string Msg1203 {
            get {
                return ResourceManager.GetString("Msg1203", resourceCulture);
            }
        }
        
        internal static string Msg1204 {
            get {
                return ResourceManager.GetString("Msg1204", resourceCulture);
            }
        }
        
        internal static string Msg1205 {
            get {
                return ResourceManager.GetString("Msg1205", resourceCulture);
            }
        }
        
        internal static string Msg1206 {
            get {
                return ResourceManager.GetString("Msg1206", resourceCulture);
            }
        }
        
        internal static string Msg1207 {
            get {
                return ResourceManager.GetString("Msg1207", resourceCulture);
            }
        }
        
        internal static string Msg1208 {
            get {
                return ResourceManager.GetString("Msg1208", resourceCulture);
            }
        }
        
        internal static string Msg1209 {
            get {
                return ResourceManager.GetString("Msg1209", resourceCulture);
            }
        }
        
        internal static string Msg1210 {
            get {
                return ResourceManager.GetString("Msg1210", resourceCulture);
            }
        }
        
        internal static string Msg1211 {
            get {
                return ResourceManager.GetString("Msg1211", resourceCulture);
            }
        }
        
        internal static string Msg1212 {
            get {
                return ResourceManager.GetString("Msg1212", resourceCulture);
            }
        }
        
        internal static string Msg1213 {
            get {
                return ResourceManager.GetString("Msg1213", resourceCulture);
            }
        }
        
        internal static string Msg1214 {
            get {
                return ResourceManager.GetString("Msg1214", resourceCulture);
            }
        }
        
        internal static string Msg1215 {
            get {
                return ResourceManager.GetString("Msg1215", resourceCulture);
            }
        }
        
        internal static string Msg1216 {
            get {
                return ResourceManager.GetString("Msg1216", resourceCulture);
            }
        }
        
        internal static string Msg1217 {
            get {
                return ResourceManager.GetString("Msg1217", resourceCulture);
            }
        }
        
        internal static string Msg1218 {
            get {
                return ResourceManager.GetString("Msg1218", resourceCulture);
            }
        }
        
        internal static string Msg1219 {
            get {
                return ResourceManager.GetString("Msg1219", resourceCulture);
            }
        }
        
        internal static string Msg1220 {
            get {
                return ResourceManager.GetString("Msg1220", resourceCulture);
            }
        }
        
        internal static string Msg1221 {
            get {
                return ResourceManager.GetString("Msg1221", resourceCulture);
            }
        }
        
        internal static string Msg1222 {
            get {
                return ResourceManager.GetString("Msg1222", resourceCulture);
            }
        }
        
        internal static string Msg1223 {
            get {
                return ResourceManager.GetString("Msg1223", resourceCulture);
            }
        }
        
        internal static string Msg1224 {
            get {
                return ResourceManager.GetString("Msg1224", resourceCulture);
            }
        }
        
        internal static string Msg1225 {
            get {
                return ResourceManager.GetString("Msg1225", resourceCulture);
            }
        }
        
        internal static string Msg1226 {
            get {
                return ResourceManager.GetString("Msg1226", resourceCulture);
            }
        }
        
        internal static string Msg1227 {
            get {
                return ResourceManager.GetString("Msg1227", resourceCulture);
            }
        }
        
        internal static string Msg1228 {
            get {
                return ResourceManager.GetString("Msg1228", resourceCulture);
            }
        }
        
        internal static string Msg1229 {
            get {
                return ResourceManager.GetString("Msg1229", resourceCulture);
            }
        }
        
        internal static string Msg1230 {
            get {
                return ResourceManager.GetString("Msg1230", resourceCulture);
            }
        }
        
        internal static string Msg1231 {
            get {
                return ResourceManager.GetString("Msg1231", resourceCulture);
            }
        }
        
        internal static string Msg1232 {
            get {
                return ResourceManager.GetString("Msg1232", resourceCulture);
            }
        }
        
        internal static string Msg1233 {
            get {
                return ResourceManager.GetString("Msg1233", resourceCulture);
            }
        }
        
        internal static string Msg1234 {
            get {
                return ResourceManager.GetString("Msg1234", resourceCulture);
            }
        }
        
        internal static string Msg1235 {
            get {
                return ResourceManager.GetString("Msg1235", resourceCulture);
            }
        }
        
        internal static string Msg1236 {
            get {
                return ResourceManager.GetString("Msg1236", resourceCulture);
            }
        }
        
        internal static string Msg1237 {
            get {
                return ResourceManager.GetString("Msg1237", resourceCulture);
            }
        }
        
        internal static string Msg1238 {
            get {
                return ResourceManager.GetString("Msg1238", resourceCulture);
            }
        }
        
        internal static string Msg1239 {
            get {
                return ResourceManager.GetString("Msg1239", resourceCulture);
            }
        }
        
        internal static string Msg1240 {
            get {
                return ResourceManager.GetString("Msg1240", resourceCulture);
            }
        }
        
        internal static string Msg1241 {
            get {
                return ResourceManager.GetString("Msg1241", resourceCulture);
            }
        }
        
        internal static string Msg1242 {
            get {
                return ResourceManager.GetString("Msg1242", resourceCulture);
            }
        }
        
        internal static string Msg1243 {
            get {
                return ResourceManager.GetString("Msg1243", resourceCulture);
            }
        }
        
        internal static string Msg1244 {
            get {
                return ResourceManager.GetString("Msg1244", resourceCulture);
            }
        }
        
        internal static string Msg1245 {
            get {
                return ResourceManager.GetString("Msg1245", resourceCulture);
            }
        }
        
        internal static string Msg1246 {
            get {
                return ResourceManager.GetString("Msg1246", resourceCulture);
            }
        }
        
        internal static string Msg1247 {
            get {
                return ResourceManager.GetString("Msg1247", resourceCulture);
            }
        }
        
        internal static string Msg1248 {
            get {
                return ResourceManager.GetString("Msg1248", resourceCulture);
            }
        }
        
        internal static string Msg1249 {
            get {
                return ResourceManager.GetString("Msg1249", resourceCulture);
            }
        }
        
        internal static string Msg1250 {
            get {
                return ResourceManager.GetString("Msg1250", resourceCulture);
            }
        }
        
        internal static string Msg1251 {
            get {
                return ResourceManager.GetString("Msg1251", resourceCulture);
            }
        }
        
        internal static string Msg1252 {
            get {
                return ResourceManager.GetString("Msg1252", resourceCulture);
            }
        }
        
        internal static string Msg1253 {
            get {
                return ResourceManager.GetString("Msg1253", resourceCulture);
            }
        }
        
        internal static string Msg1254 {
            get {
                return ResourceManager.GetString("Msg1254", resourceCulture);
            }
        }
        
        internal static string Msg1255 {
            get {
                return ResourceManager.GetString("Msg1255", resourceCulture);
            }
        }
        
        internal static string Msg1256 {
            get {
                return ResourceManager.GetString("Msg1256", resourceCulture);
            }
        }
        
        internal static string Msg1257 {
            get {
                return ResourceManager.GetString("Msg1257", resourceCulture);
            }
        }
        
        internal static string Msg1258 {
            get {
                return ResourceManager.GetString("Msg1258", resourceCulture);
            }
        }
        
        internal static string Msg1259 {
            get {
                return ResourceManager.GetString("Msg1259", resourceCulture);
            }
        }
        
        internal static string Msg1260 {
            get {
                return ResourceManager.GetString("Msg1260", resourceCulture);
            }
        }
        
        internal static string Msg1261 {
            get {
                return ResourceManager.GetString("Msg1261", resourceCulture);
            }
        }
        
        internal static string Msg1262 {
            get {
                return ResourceManager.GetString("Msg1262", resourceCulture);
            }
        }
        
        internal static string Msg1263 {
            get {
                return ResourceManager.GetString("Msg1263", resourceCulture);
            }
        }
        
        internal static string Msg1264 {
            get {
                return ResourceManager.GetString("Msg1264", resourceCulture);
            }
        }
        
        internal static string Msg1265 {
            get {
                return ResourceManager.GetString("Msg1265", resourceCulture);
            }
        }
        
        internal static string Msg1266 {
            get {
                return ResourceManager.GetString("Msg1266", resourceCulture);
            }
        }
        
        internal static string Msg1267 {
            get {
                return ResourceManager.GetString("Msg1267", resourceCulture);
            }
        }
        
        internal static string Msg1268 {
            get {
                return ResourceManager.GetString("Msg1268", resourceCulture);
            }
        }
        
        internal static string Msg1269 {
            get {
                return ResourceManager.GetString("Msg1269", resourceCulture);
            }
        }
        
        internal static string Msg1270 {
            get {
                return ResourceManager.GetString("Msg1270", resourceCulture);
            }
        }
        
        internal static string Msg1271 {
            get {
                return ResourceManager.GetString("Msg1271", resourceCulture);
            }
        }
        
        internal static string Msg1272 {
            get {
                return ResourceManager.GetString("Msg1272", resourceCulture);
            }
        }
        
        internal static string Msg1273 {
            get {
                return ResourceManager.GetString("Msg1273", resourceCulture);
            }
        }
        
        internal static string Msg1274 {
            get {
                return ResourceManager.GetString("Msg1274", resourceCulture);
            }
        }
        
        internal static string Msg1275 {
            get {
                return ResourceManager.GetString("Msg1275", resourceCulture);
            }
        }
        
        internal static string Msg1276 {
            get {
                return ResourceManager.GetString("Msg1276", resourceCulture);
            }
        }
        
        internal static string Msg1277 {
            get {
                return ResourceManager.GetString("Msg1277", resourceCulture);
            }
        }
        
        internal static string Msg1278 {
            get {
                return ResourceManager.GetString("Msg1278", resourceCulture);
            }
        }
        
        internal static string Msg1279 {
            get {
                return ResourceManager.GetString("Msg1279", resourceCulture);
            }
        }
        
        internal static string Msg1280 {
            get {
                return ResourceManager.GetString("Msg1280", resourceCulture);
            }
        }
        
        internal static string Msg1281 {
            get {
                return ResourceManager.GetString("Msg1281", resourceCulture);
            }
        }
        
        internal static string Msg1282 {
            get {
                return ResourceManager.GetString("Msg1282", resourceCulture);
            }
        }
        
        internal static string Msg1283 {
            get {
                return ResourceManager.GetString("Msg1283", resourceCulture);
            }
        }
        
        internal static string Msg1284 {
            get {
                return ResourceManager.GetString("Msg1284", resourceCulture);
            }
        }
        
        internal static string Msg1285 {
            get {
                return ResourceManager.GetString("Msg1285", resourceCulture);
            }
        }
        
        internal static string Msg1286 {
            get {
                return ResourceManager.GetString("Msg1286", resourceCulture);
            }
        }
        
        internal static string Msg1287 {
            get {
                return ResourceManager.GetString("Msg1287", resourceCulture);
            }
        }
        
        internal static string Msg1288 {
            get {
                return ResourceManager.GetString("Msg1288", resourceCulture);
            }
        }
        
        internal static string Msg1289 {
            get {
                return ResourceManager.GetString("Msg1289", resourceCulture);
            }
        }
        
        internal static string Msg1290 {
            get {
                return ResourceManager.GetString("Msg1290", resourceCulture);
            }
        }
        
        internal static string Msg1291 {
            get {
                return ResourceManager.GetString("Msg1291", resourceCulture);
            }
        }
        
        internal static string Msg1292 {
            get {
                return ResourceManager.GetString("Msg1292", resourceCulture);
            }
        }
        
        internal static string Msg1293 {
            get {
                return ResourceManager.GetString("Msg1293", resourceCulture);
            }
        }
        
        internal static string Msg1294 {
            get {
                return ResourceManager.GetString("Msg1294", resourceCulture);
            }
        }
        
        internal static string Msg1295 {
            get {
                return ResourceManager.GetString("Msg1295", resourceCulture);
            }
        }
        
        internal static string Msg1296 {
            get {
                return ResourceManager.GetString("Msg1296", resourceCulture);
            }
        }
        
        internal static string Msg1297 {
            get {
                return ResourceManager.GetString("Msg1297", resourceCulture);
            }
        }
        
        internal static string Msg1298 {
            get {
                return ResourceManager.GetString("Msg1298", resourceCulture);
            }
        }
        
        internal static string Msg1299 {
            get {
                return ResourceManager.GetString("Msg1299", resourceCulture);
            }
        }
        
        internal static string Msg1300 {
            get {
                return ResourceManager.GetString("Msg1300", resourceCulture);
            }
        }
        
        internal static string Msg1304 {
            get {
                return ResourceManager.GetString("Msg1304", resourceCulture);
            }
        }
        
        internal static string Msg1305 {
            get {
                return ResourceManager.GetString("Msg1305", resourceCulture);
            }
        }
        
        internal static string Msg1306 {
            get {
                return ResourceManager.GetString("Msg1306", resourceCulture);
            }
        }
        
        internal static string Msg1307 {
            get {
                return ResourceManager.GetString("Msg1307", resourceCulture);
            }
        }
        
        internal static string Msg1308 {
            get {
                return ResourceManager.GetString("Msg1308", resourceCulture);
            }
        }
        
        internal static string Msg1309 {
            get {
                return ResourceManager.GetString("Msg1309", resourceCulture);
            }
        }
        
        internal static string Msg1310 {
            get {
                return ResourceManager.GetString("Msg1310", resourceCulture);
            }
        }
        
        internal static string Msg1311 {
            get {
                return ResourceManager.GetString("Msg1311", resourceCulture);
            }
        }
        
        internal static string Msg1312 {
            get {
                return ResourceManager.GetString("Msg1312", resourceCulture);
            }
        }
        
        internal static string Msg1313 {
            get {
                return ResourceManager.GetString("Msg1313", resourceCulture);
            }
        }
        
        internal static string Msg1314 {
            get {
                return ResourceManager.GetString("Msg1314", resourceCulture);
            }
        }
        
        internal static string Msg1315 {
            get {
                return ResourceManager.GetString("Msg1315", resourceCulture);
            }
        }
        
        internal static string Msg1316 {
            get {
                return ResourceManager.GetString("Msg1316", resourceCulture);
            }
        }
        
        internal static string Msg1317 {
            get {
                return ResourceManager.GetString("Msg1317", resourceCulture);
            }
        }
        
        internal static string Msg1318 {
            get {
                return ResourceManager.GetString("Msg1318", resourceCulture);
            }
        }
        
        internal static string Msg1319 {
            get {
                return ResourceManager.GetString("Msg1319", resourceCulture);
            }
        }
        
        internal static string Msg1320 {
            get {
                return ResourceManager.GetString("Msg1320", resourceCulture);
            }
        }
        
        internal static string Msg1321 {
            get {
                return ResourceManager.GetString("Msg1321", resourceCulture);
            }
        }
        
        internal static string Msg1322 {
            get {
                return ResourceManager.GetString("Msg1322", resourceCulture);
            }
        }
        
        internal static string Msg1323 {
            get {
                return ResourceManager.GetString("Msg1323", resourceCulture);
            }
        }
        
        internal static string Msg1324 {
            get {
                return ResourceManager.GetString("Msg1324", resourceCulture);
            }
        }
        
        internal static string Msg1325 {
            get {
                return ResourceManager.GetString("Msg1325", resourceCulture);
            }
        }
        
        internal static string Msg1326 {
            get {
                return ResourceManager.GetString("Msg1326", resourceCulture);
            }
        }
        
        internal static string Msg1327 {
            get {
                return ResourceManager.GetString("Msg1327", resourceCulture);
            }
        }
        
        internal static string Msg1328 {
            get {
                return ResourceManager.GetString("Msg1328", resourceCulture);
            }
        }
        
        internal static string Msg1329 {
            get {
                return ResourceManager.GetString("Msg1329", resourceCulture);
            }
        }
        
        internal static string Msg1330 {
            get {
                return ResourceManager.GetString("Msg1330", resourceCulture);
            }
        }
        
        internal static string Msg1331 {
            get {
                return ResourceManager.GetString("Msg1331", resourceCulture);
            }
        }
        
        internal static string Msg1332 {
            get {
                return ResourceManager.GetString("Msg1332", resourceCulture);
            }
        }
        
        internal static string Msg1333 {
            get {
                return ResourceManager.GetString("Msg1333", resourceCulture);
            }
        }
        
        internal static string Msg1334 {
            get {
                return ResourceManager.GetString("Msg1334", resourceCulture);
            }
        }
        
        internal static string Msg1335 {
            get {
                return ResourceManager.GetString("Msg1335", resourceCulture);
            }
        }
        
        internal static string Msg1336 {
            get {
                return ResourceManager.GetString("Msg1336", resourceCulture);
            }
        }
        
        internal static string Msg1337 {
            get {
                return ResourceManager.GetString("Msg1337", resourceCulture);
            }
        }
        
        internal static string Msg1338 {
            get {
                return ResourceManager.GetString("Msg1338", resourceCulture);
            }
        }
        
        internal static string Msg1339 {
            get {
                return ResourceManager.GetString("Msg1339", resourceCulture);
            }
        }
        
        internal static string Msg1340 {
            get {
                return ResourceManager.GetString("Msg1340", resourceCulture);
            }
        }
        
        internal static string Msg1341 {
            get {
                return ResourceManager.GetString("Msg1341", resourceCulture);
            }
        }
        
        internal static string Msg1342 {
            get {
                return ResourceManager.GetString("Msg1342", resourceCulture);
            }
        }
        
        internal static string Msg1343 {
            get {
                return ResourceManager.GetString("Msg1343", resourceCulture);
            }
        }
        
        internal static string Msg1344 {
            get {
                return ResourceManager.GetString("Msg1344", resourceCulture);
            }
        }
        
        internal static string Msg1345 {
            get {
                return ResourceManager.GetString("Msg1345", resourceCulture);
            }
        }
        
        internal static string Msg1346 {
            get {
                return ResourceManager.GetString("Msg1346", resourceCulture);
            }
        }
        
        internal static string Msg1347 {
            get {
                return ResourceManager.GetString("Msg1347", resourceCulture);
            }
        }
        
        internal static string Msg1348 {
            get {
                return ResourceManager.GetString("Msg1348", resourceCulture);
            }
        }
        
        internal static string Msg1349 {
            get {
                return ResourceManager.GetString("Msg1349", resourceCulture);
            }
        }
        
        internal static string Msg1350 {
            get {
                return ResourceManager.GetString("Msg1350", resourceCulture);
            }
        }
        
        internal static string Msg1351 {
            get {
                return ResourceManager.GetString("Msg1351", resourceCulture);
            }
        }
        
        internal static string Msg1352 {
            get {
                return ResourceManager.GetString("Msg1352", resourceCulture);
            }
        }
        
        internal static string Msg1353 {
            get {
                return ResourceManager.GetString("Msg1353", resourceCulture);
            }
        }
        
        internal static string Msg1354 {
            get {
                return ResourceManager.GetString("Msg1354", resourceCulture);
            }
        }
        
        internal static string Msg1355 {
            get {
                return ResourceManager.GetString("Msg1355", resourceCulture);
            }
        }
        
        internal static string Msg1356 {
            get {
                return ResourceManager.GetString("Msg1356", resourceCulture);
            }
        }
        
        internal static string Msg1357 {
            get {
                return ResourceManager.GetString("Msg1357", resourceCulture);
            }
        }
        
        internal static string Msg1358 {
            get {
                return ResourceManager.GetString("Msg1358", resourceCulture);
            }
        }
        
        internal static string Msg1359 {
            get {
                return ResourceManager.GetString("Msg1359", resourceCulture);
            }
        }
        
        internal static string Msg1360 {
            get {
                return ResourceManager.GetString("Msg1360", resourceCulture);
            }
        }
        
        internal static string Msg1361 {
            get {
                return ResourceManager.GetString("Msg1361", resourceCulture);
            }
        }
        
        internal static string Msg1362 {
            get {
                return ResourceManager.GetString("Msg1362", resourceCulture);
            }
        }
        
        internal static string Msg1363 {
            get {
                return ResourceManager.GetString("Msg1363", resourceCulture);
            }
        }
        
        internal static string Msg1364 {
            get {
                return ResourceManager.GetString("Msg1364", resourceCulture);
            }
        }
        
        internal static string Msg1365 {
            get {
                return ResourceManager.GetString("Msg1365", resourceCulture);
            }
        }
        
        internal static string Msg1366 {
            get {
                return ResourceManager.GetString("Msg1366", resourceCulture);
            }
        }
        
        internal static string Msg1367 {
            get {
                return ResourceManager.GetString("Msg1367", resourceCulture);
            }
        }
        
        internal static string Msg1368 {
            get {
                return ResourceManager.GetString("Msg1368", resourceCulture);
            }
        }
        
        internal static string Msg1369 {
            get {
                return ResourceManager.GetString("Msg1369", resourceCulture);
            }
        }
        
        internal static string Msg1370 {
            get {
                return ResourceManager.GetString("Msg1370", resourceCulture);
            }
        }
        
        internal static string Msg1371 {
            get {
                return ResourceManager.GetString("Msg1371", resourceCulture);
            }
        }
        
        internal static string Msg1372 {
            get {
                return ResourceManager.GetString("Msg1372", resourceCulture);
            }
        }
        
        internal static string Msg1373 {
            get {
                return ResourceManager.GetString("Msg1373", resourceCulture);
            }
        }
        
        internal static string Msg1374 {
            get {
                return ResourceManager.GetString("Msg1374", resourceCulture);
            }
        }
        
        internal static string Msg1375 {
            get {
                return ResourceManager.GetString("Msg1375", resourceCulture);
            }
        }
        
        internal static string Msg1376 {
            get {
                return ResourceManager.GetString("Msg1376", resourceCulture);
            }
        }
        
        internal static string Msg1377 {
            get {
                return ResourceManager.GetString("Msg1377", resourceCulture);
            }
        }
        
        internal static string Msg1378 {
            get {
                return ResourceManager.GetString("Msg1378", resourceCulture);
            }
        }
        
        internal static string Msg1379 {
            get {
                return ResourceManager.GetString("Msg1379", resourceCulture);
            }
        }
        
        internal static string Msg1380 {
            get {
                return ResourceManager.GetString("Msg1380", resourceCulture);
            }
        }
        
        internal static string Msg1381 {
            get {
                return ResourceManager.GetString("Msg1381", resourceCulture);
            }
        }
        
        internal static string Msg1382 {
            get {
                return ResourceManager.GetString("Msg1382", resourceCulture);
            }
        }
        
        internal static string Msg1383 {
            get {
                return ResourceManager.GetString("Msg1383", resourceCulture);
            }
        }
        
        internal static string Msg1384 {
            get {
                return ResourceManager.GetString("Msg1384", resourceCulture);
            }
        }
        
        internal static string Msg1385 {
            get {
                return ResourceManager.GetString("Msg1385", resourceCulture);
            }
        }
        
        internal static string Msg1386 {
            get {
                return ResourceManager.GetString("Msg1386", resourceCulture);
            }
        }
        
        internal static string Msg1387 {
            get {
                return ResourceManager.GetString("Msg1387", resourceCulture);
            }
        }
        
        internal static string Msg1388 {
            get {
                return ResourceManager.GetString("Msg1388", resourceCulture);
            }
        }
        
        internal static string Msg1389 {
            get {
                return ResourceManager.GetString("Msg1389", resourceCulture);
            }
        }
        
        internal static string Msg1390 {
            get {
                return ResourceManager.GetString("Msg1390", resourceCulture);
            }
        }
        
        internal static string Msg1391 {
            get {
                return ResourceManager.GetString("Msg1391", resourceCulture);
            }
        }
        
        internal static string Msg1392 {
            get {
                return ResourceManager.GetString("Msg1392", resourceCulture);
            }
        }
        
        internal static string Msg1393 {
            get {
                return ResourceManager.GetString("Msg1393", resourceCulture);
            }
        }
        
        internal static string Msg1394 {
            get {
                return ResourceManager.GetString("Msg1394", resourceCulture);
            }
        }
        
        internal static string Msg1395 {
            get {
                return ResourceManager.GetString("Msg1395", resourceCulture);
            }
        }
        
        internal static string Msg1396 {
            get {
                return ResourceManager.GetString("Msg1396", resourceCulture);
            }
        }
        
        internal static string Msg1397 {
            get {
                return ResourceManager.GetString("Msg1397", resourceCulture);
            }
        }
        
        internal static string Msg1398 {
            get {
                return ResourceManager.GetString("Msg1398", resourceCulture);
            }
        }
        
        internal static string Msg1399 {
            get {
                return ResourceManager.GetString("Msg1399", resourceCulture);
            }
        }
        
        internal static string Msg1400 {
            get {
                return ResourceManager.GetString("Msg1400", resourceCulture);
            }
        }
        
        internal static string Msg1401 {
            get {
                return ResourceManager.GetString("Msg1401", resourceCulture);
            }
        }
        
        internal static string Msg1402 {
            get {
                return ResourceManager.GetString("Msg1402", resourceCulture);
            }
        }
        
        internal static string Msg1403 {
            get {
                return ResourceManager.GetString("Msg1403", resourceCulture);
            }
        }
        
        internal static string Msg1404 {
            get {
                return ResourceManager.GetString("Msg1404", resourceCulture);
            }
        }
        
        internal static string Msg1405 {
            get {
                return ResourceManager.GetString("Msg1405", resourceCulture);
            }
        }
        
        internal static string Msg1406 {
            get {
                return ResourceManager.GetString("Msg1406", resourceCulture);
            }
        }
        
        internal static string Msg1407 {
            get {
                return ResourceManager.GetString("Msg1407", resourceCulture);
            }
        }
        
        internal static string Msg1408 {
            get {
                return ResourceManager.GetString("Msg1408", resourceCulture);
            }
        }
        
        internal static string Msg1409 {
            get {
                return ResourceManager.GetString("Msg1409", resourceCulture);
            }
        }
        
        internal static string Msg1410 {
            get {
                return ResourceManager.GetString("Msg1410", resourceCulture);
            }
        }
        
        internal static string Msg1411 {
            get {
                return ResourceManager.GetString("Msg1411", resourceCulture);
            }
        }
        
        internal static string Msg1412 {
            get {
                return ResourceManager.GetString("Msg1412", resourceCulture);
            }
        }
        
        internal static string Msg1413 {
            get {
                return ResourceManager.GetString("Msg1413", resourceCulture);
            }
        }
        
        internal static string Msg1414 {
            get {
                return ResourceManager.GetString("Msg1414", resourceCulture);
            }
        }
        
        internal static string Msg1415 {
            get {
                return ResourceManager.GetString("Msg1415", resourceCulture);
            }
        }
        
        internal static string Msg1416 {
            get {
                return ResourceManager.GetString("Msg1416", resourceCulture);
            }
        }
        
        internal static string Msg1417 {
            get {
                return ResourceManager.GetString("Msg1417", resourceCulture);
            }
        }
        
        internal static string Msg1418 {
            get {
                return ResourceManager.GetString("Msg1418", resourceCulture);
            }
        }
        
        internal static string Msg1419 {
            get {
                return ResourceManager.GetString("Msg1419", resourceCulture);
            }
        }
        
        internal static string Msg1420 {
            get {
                return ResourceManager.GetString("Msg1420", resourceCulture);
            }
        }
        
        internal static string Msg1421 {
            get {
                return ResourceManager.GetString("Msg1421", resourceCulture);
            }
        }
        
        internal static string Msg1422 {
            get {
                return ResourceManager.GetString("Msg1422", resourceCulture);
            }
        }
        
        internal static string Msg1423 {
            get {
                return ResourceManager.GetString("Msg1423", resourceCulture);
            }
        }
        
        internal static string Msg1424 {
            get {
                return ResourceManager.GetString("Msg1424", resourceCulture);
            }
        }
        
        internal static string Msg1425 {
            get {
                return ResourceManager.GetString("Msg1425", resourceCulture);
            }
        }
        
        internal static string Msg1426 {
            get {
                return ResourceManager.GetString("Msg1426", resourceCulture);
            }
        }
        
        internal static string Msg1427 {
            get {
                return ResourceManager.GetString("Msg1427", resourceCulture);
            }
        }
        
        internal static string Msg1428 {
            get {
                return ResourceManager.GetString("Msg1428", resourceCulture);
            }
        }
        
        internal static string Msg1429 {
            get {
                return ResourceManager.GetString("Msg1429", resourceCulture);
            }
        }
        
        internal static string Msg1430 {
            get {
                return ResourceManager.GetString("Msg1430", resourceCulture);
            }
        }
        
        internal static string Msg1431 {
            get {
                return ResourceManager.GetString("Msg1431", resourceCulture);
            }
        }
        
        internal static string Msg1432 {
            get {
                return ResourceManager.GetString("Msg1432", resourceCulture);
            }
        }
        
        internal static string Msg1433 {
            get {
                return ResourceManager.GetString("Msg1433", resourceCulture);
            }
        }
        
        internal static string Msg1434 {
            get {
                return ResourceManager.GetString("Msg1434", resourceCulture);
            }
        }
        
        internal static string Msg1435 {
            get {
                return ResourceManager.GetString("Msg1435", resourceCulture);
            }
        }
        
        internal static string Msg1436 {
            get {
                return ResourceManager.GetString("Msg1436", resourceCulture);
            }
        }
        
        internal static string Msg1437 {
            get {
                return ResourceManager.GetString("Msg1437", resourceCulture);
            }
        }
        
        internal static string Msg1438 {
            get {
                return ResourceManager.GetString("Msg1438", resourceCulture);
            }
        }
        
        internal static string Msg1439 {
            get {
                return ResourceManager.GetString("Msg1439", resourceCulture);
            }
        }
        
        internal static string Msg1440 {
            get {
                return ResourceManager.GetString("Msg1440", resourceCulture);
            }
        }
    }
}
