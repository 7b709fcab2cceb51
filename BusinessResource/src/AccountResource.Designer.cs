namespace BusinessResource.My.Resources {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    // このクラスは StronglyTypedResourceBuilder によって自動生成されました
    // (このバージョン: 4.0.0.0)
    //  
    //     変更するには、.ResX ファイルを編集して、/str オプションを指定して 
    //     ResGen を実行し直すか、または VS プロジェクトをビルドし直します。
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class AccountResource {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal AccountResource() {
        }
        
        /// <summary>
        ///   このクラスで使用しているキャッシュされた ResourceManager のインスタンスを返します。
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("BusinessResource.AccountResource", typeof(AccountResource).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   すべてについて、現在のスレッドの CurrentUICulture プロパティをオーバーライドします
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
        
        internal static string AcnoBlank {
            get {
                return ResourceManager.GetString("AcnoBlank", resourceCulture);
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
    }
}
