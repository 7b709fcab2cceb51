namespace BusinessResource.My.Resources {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    internal class CommonResource2 {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal CommonResource2() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("BusinessResource.CommonResource2", typeof(CommonResource2).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        internal static string Msg0001
        {
            get
            {
                return ResourceManager.GetString("Msg0001", resourceCulture);
            }
        }

        internal static string Msg0002
        {
            get
            {
                return ResourceManager.GetString("Msg0002", resourceCulture);
            }
        }

        internal static string Msg0003
        {
            get
            {
                return ResourceManager.GetString("Msg0003", resourceCulture);
            }
        }

        internal static string Msg0004
        {
            get
            {
                return ResourceManager.GetString("Msg0004", resourceCulture);
            }
        }

        internal static string Msg0005
        {
            get
            {
                return ResourceManager.GetString("Msg0005", resourceCulture);
            }
        }

        internal static string Msg0006
        {
            get
            {
                return ResourceManager.GetString("Msg0006", resourceCulture);
            }
        }

        internal static string Msg0007
        {
            get
            {
                return ResourceManager.GetString("Msg0007", resourceCulture);
            }
        }

        internal static string Msg0008
        {
            get
            {
                return ResourceManager.GetString("Msg0008", resourceCulture);
            }
        }

        internal static string Msg0009
        {
            get
            {
                return ResourceManager.GetString("Msg0009", resourceCulture);
            }
        }

        internal static string Msg0010
        {
            get
            {
                return ResourceManager.GetString("Msg0010", resourceCulture);
            }
        }

        internal static string Msg0011
        {
            get
            {
                return ResourceManager.GetString("Msg0011", resourceCulture);
            }
        }

        internal static string Msg0012
        {
            get
            {
                return ResourceManager.GetString("Msg0012", resourceCulture);
            }
        }

        internal static string Msg0013
        {
            get
            {
                return ResourceManager.GetString("Msg0013", resourceCulture);
            }
        }

        internal static string Msg0014
        {
            get
            {
                return ResourceManager.GetString("Msg0014", resourceCulture);
            }
        }

        internal static string Msg0015
        {
            get
            {
                return ResourceManager.GetString("Msg0015", resourceCulture);
            }
        }

        internal static string Msg0016
        {
            get
            {
                return ResourceManager.GetString("Msg0016", resourceCulture);
            }
        }

        internal static string Msg0017
        {
            get
            {
                return ResourceManager.GetString("Msg0017", resourceCulture);
            }
        }

        internal static string Msg0018
        {
            get
            {
                return ResourceManager.GetString("Msg0018", resourceCulture);
            }
        }

        internal static string Msg0019
        {
            get
            {
                return ResourceManager.GetString("Msg0019", resourceCulture);
            }
        }

        internal static string Msg0020
        {
            get
            {
                return ResourceManager.GetString("Msg0020", resourceCulture);
            }
        }

        internal static string Msg0021
        {
            get
            {
                return ResourceManager.GetString("Msg0021", resourceCulture);
            }
        }

        internal static string Msg0022
        {
            get
            {
                return ResourceManager.GetString("Msg0022", resourceCulture);
            }
        }

        internal static string Msg0023
        {
            get
            {
                return ResourceManager.GetString("Msg0023", resourceCulture);
            }
        }

        internal static string Msg0024
        {
            get
            {
                return ResourceManager.GetString("Msg0024", resourceCulture);
            }
        }

        internal static string Msg0025
        {
            get
            {
                return ResourceManager.GetString("Msg0025", resourceCulture);
            }
        }

        internal static string Msg0026
        {
            get
            {
                return ResourceManager.GetString("Msg0026", resourceCulture);
            }
        }

        internal static string Msg0027
        {
            get
            {
                return ResourceManager.GetString("Msg0027", resourceCulture);
            }
        }

        internal static string Msg0028
        {
            get
            {
                return ResourceManager.GetString("Msg0028", resourceCulture);
            }
        }

        internal static string Msg0029
        {
            get
            {
                return ResourceManager.GetString("Msg0029", resourceCulture);
            }
        }

        internal static string Msg0030
        {
            get
            {
                return ResourceManager.GetString("Msg0030", resourceCulture);
            }
        }

        internal static string Msg0031
        {
            get
            {
                return ResourceManager.GetString("Msg0031", resourceCulture);
            }
        }

        internal static string Msg0032
        {
            get
            {
                return ResourceManager.GetString("Msg0032", resourceCulture);
            }
        }

        internal static string Msg0033
        {
            get
            {
                return ResourceManager.GetString("Msg0033", resourceCulture);
            }
        }

        internal static string Msg0034
        {
            get
            {
                return ResourceManager.GetString("Msg0034", resourceCulture);
            }
        }

        internal static string Msg0035
        {
            get
            {
                return ResourceManager.GetString("Msg0035", resourceCulture);
            }
        }

        internal static string Msg0036
        {
            get
            {
                return ResourceManager.GetString("Msg0036", resourceCulture);
            }
        }

        internal static string Msg0037
        {
            get
            {
                return ResourceManager.GetString("Msg0037", resourceCulture);
            }
        }

        internal static string Msg0038
        {
            get
            {
                return ResourceManager.GetString("Msg0038", resourceCulture);
            }
        }

        internal static string Msg0039
        {
            get
            {
                return ResourceManager.GetString("Msg0039", resourceCulture);
            }
        }

        internal static string Msg0040
        {
            get
            {
                return ResourceManager.GetString("Msg0040", resourceCulture);
            }
        }

        internal static string Msg0041
        {
            get
            {
                return ResourceManager.GetString("Msg0041", resourceCulture);
            }
        }

        internal static string Msg0042
        {
            get
            {
                return ResourceManager.GetString("Msg0042", resourceCulture);
            }
        }

        internal static string Msg0043
        {
            get
            {
                return ResourceManager.GetString("Msg0043", resourceCulture);
            }
        }

        internal static string Msg0044
        {
            get
            {
                return ResourceManager.GetString("Msg0044", resourceCulture);
            }
        }

        internal static string Msg0045
        {
            get
            {
                return ResourceManager.GetString("Msg0045", resourceCulture);
            }
        }

        internal static string Msg0046
        {
            get
            {
                return ResourceManager.GetString("Msg0046", resourceCulture);
            }
        }

        internal static string Msg0047
        {
            get
            {
                return ResourceManager.GetString("Msg0047", resourceCulture);
            }
        }

        internal static string Msg0048
        {
            get
            {
                return ResourceManager.GetString("Msg0048", resourceCulture);
            }
        }

        internal static string Msg0049
        {
            get
            {
                return ResourceManager.GetString("Msg0049", resourceCulture);
            }
        }

        internal static string Msg0050
        {
            get
            {
                return ResourceManager.GetString("Msg0050", resourceCulture);
            }
        }

        internal static string Msg0051
        {
            get
            {
                return ResourceManager.GetString("Msg0051", resourceCulture);
            }
        }

        internal static string Msg0052
        {
            get
            {
                return ResourceManager.GetString("Msg0052", resourceCulture);
            }
        }

        internal static string Msg0053
        {
            get
            {
                return ResourceManager.GetString("Msg0053", resourceCulture);
            }
        }

        internal static string Msg0054
        {
            get
            {
                return ResourceManager.GetString("Msg0054", resourceCulture);
            }
        }

        internal static string Msg0055
        {
            get
            {
                return ResourceManager.GetString("Msg0055", resourceCulture);
            }
        }

        internal static string Msg0056
        {
            get
            {
                return ResourceManager.GetString("Msg0056", resourceCulture);
            }
        }

        internal static string Msg0057
        {
            get
            {
                return ResourceManager.GetString("Msg0057", resourceCulture);
            }
        }

        internal static string Msg0058
        {
            get
            {
                return ResourceManager.GetString("Msg0058", resourceCulture);
            }
        }

        internal static string Msg0059
        {
            get
            {
                return ResourceManager.GetString("Msg0059", resourceCulture);
            }
        }

        internal static string Msg0060
        {
            get
            {
                return ResourceManager.GetString("Msg0060", resourceCulture);
            }
        }

        internal static string Msg0061
        {
            get
            {
                return ResourceManager.GetString("Msg0061", resourceCulture);
            }
        }

        internal static string Msg0062
        {
            get
            {
                return ResourceManager.GetString("Msg0062", resourceCulture);
            }
        }

        internal static string Msg0063
        {
            get
            {
                return ResourceManager.GetString("Msg0063", resourceCulture);
            }
        }

        internal static string Msg0064
        {
            get
            {
                return ResourceManager.GetString("Msg0064", resourceCulture);
            }
        }

        internal static string Msg0065
        {
            get
            {
                return ResourceManager.GetString("Msg0065", resourceCulture);
            }
        }

        internal static string Msg0066
        {
            get
            {
                return ResourceManager.GetString("Msg0066", resourceCulture);
            }
        }

        internal static string Msg0067
        {
            get
            {
                return ResourceManager.GetString("Msg0067", resourceCulture);
            }
        }

        internal static string Msg0068
        {
            get
            {
                return ResourceManager.GetString("Msg0068", resourceCulture);
            }
        }

        internal static string Msg0069
        {
            get
            {
                return ResourceManager.GetString("Msg0069", resourceCulture);
            }
        }

        internal static string Msg0070
        {
            get
            {
                return ResourceManager.GetString("Msg0070", resourceCulture);
            }
        }

        internal static string Msg0071
        {
            get
            {
                return ResourceManager.GetString("Msg0071", resourceCulture);
            }
        }

        internal static string Msg0072
        {
            get
            {
                return ResourceManager.GetString("Msg0072", resourceCulture);
            }
        }

        internal static string Msg0073
        {
            get
            {
                return ResourceManager.GetString("Msg0073", resourceCulture);
            }
        }

        internal static string Msg0074
        {
            get
            {
                return ResourceManager.GetString("Msg0074", resourceCulture);
            }
        }

        internal static string Msg0075
        {
            get
            {
                return ResourceManager.GetString("Msg0075", resourceCulture);
            }
        }

        internal static string Msg0076
        {
            get
            {
                return ResourceManager.GetString("Msg0076", resourceCulture);
            }
        }

        internal static string Msg0077
        {
            get
            {
                return ResourceManager.GetString("Msg0077", resourceCulture);
            }
        }

        internal static string Msg0078
        {
            get
            {
                return ResourceManager.GetString("Msg0078", resourceCulture);
            }
        }

        internal static string Msg0079
        {
            get
            {
                return ResourceManager.GetString("Msg0079", resourceCulture);
            }
        }

        internal static string Msg0080
        {
            get
            {
                return ResourceManager.GetString("Msg0080", resourceCulture);
            }
        }

        internal static string Msg0081
        {
            get
            {
                return ResourceManager.GetString("Msg0081", resourceCulture);
            }
        }

        internal static string Msg0082
        {
            get
            {
                return ResourceManager.GetString("Msg0082", resourceCulture);
            }
        }

        internal static string Msg0083
        {
            get
            {
                return ResourceManager.GetString("Msg0083", resourceCulture);
            }
        }

        internal static string Msg0084
        {
            get
            {
                return ResourceManager.GetString("Msg0084", resourceCulture);
            }
        }

        internal static string Msg0085
        {
            get
            {
                return ResourceManager.GetString("Msg0085", resourceCulture);
            }
        }

        internal static string Msg0086
        {
            get
            {
                return ResourceManager.GetString("Msg0086", resourceCulture);
            }
        }

        internal static string Msg0087
        {
            get
            {
                return ResourceManager.GetString("Msg0087", resourceCulture);
            }
        }

        internal static string Msg0088
        {
            get
            {
                return ResourceManager.GetString("Msg0088", resourceCulture);
            }
        }

        internal static string Msg0089
        {
            get
            {
                return ResourceManager.GetString("Msg0089", resourceCulture);
            }
        }

        internal static string Msg0090
        {
            get
            {
                return ResourceManager.GetString("Msg0090", resourceCulture);
            }
        }

        internal static string Msg0091
        {
            get
            {
                return ResourceManager.GetString("Msg0091", resourceCulture);
            }
        }

        internal static string Msg0092
        {
            get
            {
                return ResourceManager.GetString("Msg0092", resourceCulture);
            }
        }

        internal static string Msg0093
        {
            get
            {
                return ResourceManager.GetString("Msg0093", resourceCulture);
            }
        }

        internal static string Msg0094
        {
            get
            {
                return ResourceManager.GetString("Msg0094", resourceCulture);
            }
        }

        internal static string Msg0095
        {
            get
            {
                return ResourceManager.GetString("Msg0095", resourceCulture);
            }
        }

        internal static string Msg0096
        {
            get
            {
                return ResourceManager.GetString("Msg0096", resourceCulture);
            }
        }

        internal static string Msg0097
        {
            get
            {
                return ResourceManager.GetString("Msg0097", resourceCulture);
            }
        }

        internal static string Msg0098
        {
            get
            {
                return ResourceManager.GetString("Msg0098", resourceCulture);
            }
        }

        internal static string Msg0099
        {
            get
            {
                return ResourceManager.GetString("Msg0099", resourceCulture);
            }
        }

        internal static string Msg0100
        {
            get
            {
                return ResourceManager.GetString("Msg0100", resourceCulture);
            }
        }

        internal static string Msg0101
        {
            get
            {
                return ResourceManager.GetString("Msg0101", resourceCulture);
            }
        }

        internal static string Msg0102
        {
            get
            {
                return ResourceManager.GetString("Msg0102", resourceCulture);
            }
        }

        internal static string Msg0103
        {
            get
            {
                return ResourceManager.GetString("Msg0103", resourceCulture);
            }
        }

        internal static string Msg0104
        {
            get
            {
                return ResourceManager.GetString("Msg0104", resourceCulture);
            }
        }

        internal static string Msg0105
        {
            get
            {
                return ResourceManager.GetString("Msg0105", resourceCulture);
            }
        }

        internal static string Msg0106
        {
            get
            {
                return ResourceManager.GetString("Msg0106", resourceCulture);
            }
        }

        internal static string Msg0107
        {
            get
            {
                return ResourceManager.GetString("Msg0107", resourceCulture);
            }
        }

        internal static string Msg0108
        {
            get
            {
                return ResourceManager.GetString("Msg0108", resourceCulture);
            }
        }

        internal static string Msg0109
        {
            get
            {
                return ResourceManager.GetString("Msg0109", resourceCulture);
            }
        }

        internal static string Msg0110
        {
            get
            {
                return ResourceManager.GetString("Msg0110", resourceCulture);
            }
        }

        internal static string Msg0111
        {
            get
            {
                return ResourceManager.GetString("Msg0111", resourceCulture);
            }
        }

        internal static string Msg0112
        {
            get
            {
                return ResourceManager.GetString("Msg0112", resourceCulture);
            }
        }

        internal static string Msg0113
        {
            get
            {
                return ResourceManager.GetString("Msg0113", resourceCulture);
            }
        }

        internal static string Msg0114
        {
            get
            {
                return ResourceManager.GetString("Msg0114", resourceCulture);
            }
        }

        internal static string Msg0115
        {
            get
            {
                return ResourceManager.GetString("Msg0115", resourceCulture);
            }
        }

        internal static string Msg0116
        {
            get
            {
                return ResourceManager.GetString("Msg0116", resourceCulture);
            }
        }

        internal static string Msg0117
        {
            get
            {
                return ResourceManager.GetString("Msg0117", resourceCulture);
            }
        }

        internal static string Msg0118
        {
            get
            {
                return ResourceManager.GetString("Msg0118", resourceCulture);
            }
        }

        internal static string Msg0119
        {
            get
            {
                return ResourceManager.GetString("Msg0119", resourceCulture);
            }
        }

        internal static string Msg0120
        {
            get
            {
                return ResourceManager.GetString("Msg0120", resourceCulture);
            }
        }

        internal static string Msg0121
        {
            get
            {
                return ResourceManager.GetString("Msg0121", resourceCulture);
            }
        }

        internal static string Msg0122
        {
            get
            {
                return ResourceManager.GetString("Msg0122", resourceCulture);
            }
        }

        internal static string Msg0123
        {
            get
            {
                return ResourceManager.GetString("Msg0123", resourceCulture);
            }
        }

        internal static string Msg0124
        {
            get
            {
                return ResourceManager.GetString("Msg0124", resourceCulture);
            }
        }

        internal static string Msg0125
        {
            get
            {
                return ResourceManager.GetString("Msg0125", resourceCulture);
            }
        }

        internal static string Msg0126
        {
            get
            {
                return ResourceManager.GetString("Msg0126", resourceCulture);
            }
        }

        internal static string Msg0127
        {
            get
            {
                return ResourceManager.GetString("Msg0127", resourceCulture);
            }
        }

        internal static string Msg0128
        {
            get
            {
                return ResourceManager.GetString("Msg0128", resourceCulture);
            }
        }

        internal static string Msg0129
        {
            get
            {
                return ResourceManager.GetString("Msg0129", resourceCulture);
            }
        }

        internal static string Msg0130
        {
            get
            {
                return ResourceManager.GetString("Msg0130", resourceCulture);
            }
        }

        internal static string Msg0131
        {
            get
            {
                return ResourceManager.GetString("Msg0131", resourceCulture);
            }
        }

        internal static string Msg0132
        {
            get
            {
                return ResourceManager.GetString("Msg0132", resourceCulture);
            }
        }

        internal static string Msg0133
        {
            get
            {
                return ResourceManager.GetString("Msg0133", resourceCulture);
            }
        }

        internal static string Msg0134
        {
            get
            {
                return ResourceManager.GetString("Msg0134", resourceCulture);
            }
        }

        internal static string Msg0135
        {
            get
            {
                return ResourceManager.GetString("Msg0135", resourceCulture);
            }
        }

        internal static string Msg0136
        {
            get
            {
                return ResourceManager.GetString("Msg0136", resourceCulture);
            }
        }

        internal static string Msg0137
        {
            get
            {
                return ResourceManager.GetString("Msg0137", resourceCulture);
            }
        }

        internal static string Msg0138
        {
            get
            {
                return ResourceManager.GetString("Msg0138", resourceCulture);
            }
        }

        internal static string Msg0139
        {
            get
            {
                return ResourceManager.GetString("Msg0139", resourceCulture);
            }
        }

        internal static string Msg0140
        {
            get
            {
                return ResourceManager.GetString("Msg0140", resourceCulture);
            }
        }

        internal static string Msg0141
        {
            get
            {
                return ResourceManager.GetString("Msg0141", resourceCulture);
            }
        }

        internal static string Msg0142
        {
            get
            {
                return ResourceManager.GetString("Msg0142", resourceCulture);
            }
        }

        internal static string Msg0143
        {
            get
            {
                return ResourceManager.GetString("Msg0143", resourceCulture);
            }
        }

        internal static string Msg0144
        {
            get
            {
                return ResourceManager.GetString("Msg0144", resourceCulture);
            }
        }

        internal static string Msg0145
        {
            get
            {
                return ResourceManager.GetString("Msg0145", resourceCulture);
            }
        }

        internal static string Msg0146
        {
            get
            {
                return ResourceManager.GetString("Msg0146", resourceCulture);
            }
        }

        internal static string Msg0147
        {
            get
            {
                return ResourceManager.GetString("Msg0147", resourceCulture);
            }
        }

        internal static string Msg0148
        {
            get
            {
                return ResourceManager.GetString("Msg0148", resourceCulture);
            }
        }

        internal static string Msg0149
        {
            get
            {
                return ResourceManager.GetString("Msg0149", resourceCulture);
            }
        }

        internal static string Msg0150
        {
            get
            {
                return ResourceManager.GetString("Msg0150", resourceCulture);
            }
        }

        internal static string Msg0151
        {
            get
            {
                return ResourceManager.GetString("Msg0151", resourceCulture);
            }
        }

        internal static string Msg0152
        {
            get
            {
                return ResourceManager.GetString("Msg0152", resourceCulture);
            }
        }

        internal static string Msg0153
        {
            get
            {
                return ResourceManager.GetString("Msg0153", resourceCulture);
            }
        }

        internal static string Msg0154
        {
            get
            {
                return ResourceManager.GetString("Msg0154", resourceCulture);
            }
        }

        internal static string Msg0155
        {
            get
            {
                return ResourceManager.GetString("Msg0155", resourceCulture);
            }
        }

        internal static string Msg0156
        {
            get
            {
                return ResourceManager.GetString("Msg0156", resourceCulture);
            }
        }

        internal static string Msg0157
        {
            get
            {
                return ResourceManager.GetString("Msg0157", resourceCulture);
            }
        }

        internal static string Msg0158
        {
            get
            {
                return ResourceManager.GetString("Msg0158", resourceCulture);
            }
        }

        internal static string Msg0159
        {
            get
            {
                return ResourceManager.GetString("Msg0159", resourceCulture);
            }
        }

        internal static string Msg0160
        {
            get
            {
                return ResourceManager.GetString("Msg0160", resourceCulture);
            }
        }

        internal static string Msg0161
        {
            get
            {
                return ResourceManager.GetString("Msg0161", resourceCulture);
            }
        }

        internal static string Msg0162
        {
            get
            {
                return ResourceManager.GetString("Msg0162", resourceCulture);
            }
        }

        internal static string Msg0163
        {
            get
            {
                return ResourceManager.GetString("Msg0163", resourceCulture);
            }
        }

        internal static string Msg0164
        {
            get
            {
                return ResourceManager.GetString("Msg0164", resourceCulture);
            }
        }

        internal static string Msg0165
        {
            get
            {
                return ResourceManager.GetString("Msg0165", resourceCulture);
            }
        }

        internal static string Msg0166
        {
            get
            {
                return ResourceManager.GetString("Msg0166", resourceCulture);
            }
        }

        internal static string Msg0167
        {
            get
            {
                return ResourceManager.GetString("Msg0167", resourceCulture);
            }
        }

        internal static string Msg0168
        {
            get
            {
                return ResourceManager.GetString("Msg0168", resourceCulture);
            }
        }

        internal static string Msg0169
        {
            get
            {
                return ResourceManager.GetString("Msg0169", resourceCulture);
            }
        }

        internal static string Msg0170
        {
            get
            {
                return ResourceManager.GetString("Msg0170", resourceCulture);
            }
        }

        internal static string Msg0171
        {
            get
            {
                return ResourceManager.GetString("Msg0171", resourceCulture);
            }
        }

        internal static string Msg0172
        {
            get
            {
                return ResourceManager.GetString("Msg0172", resourceCulture);
            }
        }

        internal static string Msg0173
        {
            get
            {
                return ResourceManager.GetString("Msg0173", resourceCulture);
            }
        }

        internal static string Msg0174
        {
            get
            {
                return ResourceManager.GetString("Msg0174", resourceCulture);
            }
        }

        internal static string Msg0175
        {
            get
            {
                return ResourceManager.GetString("Msg0175", resourceCulture);
            }
        }

        internal static string Msg0176
        {
            get
            {
                return ResourceManager.GetString("Msg0176", resourceCulture);
            }
        }

        internal static string Msg0177
        {
            get
            {
                return ResourceManager.GetString("Msg0177", resourceCulture);
            }
        }

        internal static string Msg0178
        {
            get
            {
                return ResourceManager.GetString("Msg0178", resourceCulture);
            }
        }

        internal static string Msg0179
        {
            get
            {
                return ResourceManager.GetString("Msg0179", resourceCulture);
            }
        }

        internal static string Msg0180
        {
            get
            {
                return ResourceManager.GetString("Msg0180", resourceCulture);
            }
        }

        internal static string Msg0181
        {
            get
            {
                return ResourceManager.GetString("Msg0181", resourceCulture);
            }
        }

        internal static string Msg0182
        {
            get
            {
                return ResourceManager.GetString("Msg0182", resourceCulture);
            }
        }

        internal static string Msg0183
        {
            get
            {
                return ResourceManager.GetString("Msg0183", resourceCulture);
            }
        }

        internal static string Msg0184
        {
            get
            {
                return ResourceManager.GetString("Msg0184", resourceCulture);
            }
        }

        internal static string Msg0185
        {
            get
            {
                return ResourceManager.GetString("Msg0185", resourceCulture);
            }
        }

        internal static string Msg0186
        {
            get
            {
                return ResourceManager.GetString("Msg0186", resourceCulture);
            }
        }

        internal static string Msg0187
        {
            get
            {
                return ResourceManager.GetString("Msg0187", resourceCulture);
            }
        }

        internal static string Msg0188
        {
            get
            {
                return ResourceManager.GetString("Msg0188", resourceCulture);
            }
        }

        internal static string Msg0189
        {
            get
            {
                return ResourceManager.GetString("Msg0189", resourceCulture);
            }
        }

        internal static string Msg0190
        {
            get
            {
                return ResourceManager.GetString("Msg0190", resourceCulture);
            }
        }

        internal static string Msg0191
        {
            get
            {
                return ResourceManager.GetString("Msg0191", resourceCulture);
            }
        }

        internal static string Msg0192
        {
            get
            {
                return ResourceManager.GetString("Msg0192", resourceCulture);
            }
        }

        internal static string Msg0193
        {
            get
            {
                return ResourceManager.GetString("Msg0193", resourceCulture);
            }
        }

        internal static string Msg0194
        {
            get
            {
                return ResourceManager.GetString("Msg0194", resourceCulture);
            }
        }

        internal static string Msg0195
        {
            get
            {
                return ResourceManager.GetString("Msg0195", resourceCulture);
            }
        }

        internal static string Msg0196
        {
            get
            {
                return ResourceManager.GetString("Msg0196", resourceCulture);
            }
        }

        internal static string Msg0197
        {
            get
            {
                return ResourceManager.GetString("Msg0197", resourceCulture);
            }
        }

        internal static string Msg0198
        {
            get
            {
                return ResourceManager.GetString("Msg0198", resourceCulture);
            }
        }

        internal static string Msg0199
        {
            get
            {
                return ResourceManager.GetString("Msg0199", resourceCulture);
            }
        }

        internal static string Msg0200
        {
            get
            {
                return ResourceManager.GetString("Msg0200", resourceCulture);
            }
        }

        internal static string Msg0201
        {
            get
            {
                return ResourceManager.GetString("Msg0201", resourceCulture);
            }
        }

        internal static string Msg0202
        {
            get
            {
                return ResourceManager.GetString("Msg0202", resourceCulture);
            }
        }

        internal static string Msg0203
        {
            get
            {
                return ResourceManager.GetString("Msg0203", resourceCulture);
            }
        }

        internal static string Msg0204
        {
            get
            {
                return ResourceManager.GetString("Msg0204", resourceCulture);
            }
        }

        internal static string Msg0205
        {
            get
            {
                return ResourceManager.GetString("Msg0205", resourceCulture);
            }
        }

        internal static string Msg0206
        {
            get
            {
                return ResourceManager.GetString("Msg0206", resourceCulture);
            }
        }

        internal static string Msg0207
        {
            get
            {
                return ResourceManager.GetString("Msg0207", resourceCulture);
            }
        }

        internal static string Msg0208
        {
            get
            {
                return ResourceManager.GetString("Msg0208", resourceCulture);
            }
        }

        internal static string Msg0209
        {
            get
            {
                return ResourceManager.GetString("Msg0209", resourceCulture);
            }
        }

        internal static string Msg0210
        {
            get
            {
                return ResourceManager.GetString("Msg0210", resourceCulture);
            }
        }

        internal static string Msg0211
        {
            get
            {
                return ResourceManager.GetString("Msg0211", resourceCulture);
            }
        }

        internal static string Msg0212
        {
            get
            {
                return ResourceManager.GetString("Msg0212", resourceCulture);
            }
        }

        internal static string Msg0213
        {
            get
            {
                return ResourceManager.GetString("Msg0213", resourceCulture);
            }
        }

        internal static string Msg0214
        {
            get
            {
                return ResourceManager.GetString("Msg0214", resourceCulture);
            }
        }

        internal static string Msg0215
        {
            get
            {
                return ResourceManager.GetString("Msg0215", resourceCulture);
            }
        }

        internal static string Msg0216
        {
            get
            {
                return ResourceManager.GetString("Msg0216", resourceCulture);
            }
        }

        internal static string Msg0217
        {
            get
            {
                return ResourceManager.GetString("Msg0217", resourceCulture);
            }
        }

        internal static string Msg0218
        {
            get
            {
                return ResourceManager.GetString("Msg0218", resourceCulture);
            }
        }

        internal static string Msg0219
        {
            get
            {
                return ResourceManager.GetString("Msg0219", resourceCulture);
            }
        }

        internal static string Msg0220
        {
            get
            {
                return ResourceManager.GetString("Msg0220", resourceCulture);
            }
        }

        internal static string Msg0221
        {
            get
            {
                return ResourceManager.GetString("Msg0221", resourceCulture);
            }
        }

        internal static string Msg0222
        {
            get
            {
                return ResourceManager.GetString("Msg0222", resourceCulture);
            }
        }

        internal static string Msg0223
        {
            get
            {
                return ResourceManager.GetString("Msg0223", resourceCulture);
            }
        }

        internal static string Msg0224
        {
            get
            {
                return ResourceManager.GetString("Msg0224", resourceCulture);
            }
        }

        internal static string Msg0225
        {
            get
            {
                return ResourceManager.GetString("Msg0225", resourceCulture);
            }
        }

        internal static string Msg0226
        {
            get
            {
                return ResourceManager.GetString("Msg0226", resourceCulture);
            }
        }

        internal static string Msg0227
        {
            get
            {
                return ResourceManager.GetString("Msg0227", resourceCulture);
            }
        }

        internal static string Msg0228
        {
            get
            {
                return ResourceManager.GetString("Msg0228", resourceCulture);
            }
        }

        internal static string Msg0229
        {
            get
            {
                return ResourceManager.GetString("Msg0229", resourceCulture);
            }
        }

        internal static string Msg0230
        {
            get
            {
                return ResourceManager.GetString("Msg0230", resourceCulture);
            }
        }

        internal static string Msg0231
        {
            get
            {
                return ResourceManager.GetString("Msg0231", resourceCulture);
            }
        }

        internal static string Msg0232
        {
            get
            {
                return ResourceManager.GetString("Msg0232", resourceCulture);
            }
        }

        internal static string Msg0233
        {
            get
            {
                return ResourceManager.GetString("Msg0233", resourceCulture);
            }
        }

        internal static string Msg0234
        {
            get
            {
                return ResourceManager.GetString("Msg0234", resourceCulture);
            }
        }

        internal static string Msg0235
        {
            get
            {
                return ResourceManager.GetString("Msg0235", resourceCulture);
            }
        }

        internal static string Msg0236
        {
            get
            {
                return ResourceManager.GetString("Msg0236", resourceCulture);
            }
        }

        internal static string Msg0237
        {
            get
            {
                return ResourceManager.GetString("Msg0237", resourceCulture);
            }
        }

        internal static string Msg0238
        {
            get
            {
                return ResourceManager.GetString("Msg0238", resourceCulture);
            }
        }

        internal static string Msg0239
        {
            get
            {
                return ResourceManager.GetString("Msg0239", resourceCulture);
            }
        }

        internal static string Msg0240
        {
            get
            {
                return ResourceManager.GetString("Msg0240", resourceCulture);
            }
        }

        internal static string Msg0241
        {
            get
            {
                return ResourceManager.GetString("Msg0241", resourceCulture);
            }
        }

        internal static string Msg0242
        {
            get
            {
                return ResourceManager.GetString("Msg0242", resourceCulture);
            }
        }

        internal static string Msg0243
        {
            get
            {
                return ResourceManager.GetString("Msg0243", resourceCulture);
            }
        }

        internal static string Msg0244
        {
            get
            {
                return ResourceManager.GetString("Msg0244", resourceCulture);
            }
        }

        internal static string Msg0245
        {
            get
            {
                return ResourceManager.GetString("Msg0245", resourceCulture);
            }
        }

        internal static string Msg0246
        {
            get
            {
                return ResourceManager.GetString("Msg0246", resourceCulture);
            }
        }

        internal static string Msg0247
        {
            get
            {
                return ResourceManager.GetString("Msg0247", resourceCulture);
            }
        }

        internal static string Msg0248
        {
            get
            {
                return ResourceManager.GetString("Msg0248", resourceCulture);
            }
        }

        internal static string Msg0249
        {
            get
            {
                return ResourceManager.GetString("Msg0249", resourceCulture);
            }
        }

        internal static string Msg0250
        {
            get
            {
                return ResourceManager.GetString("Msg0250", resourceCulture);
            }
        }

        internal static string Msg0251
        {
            get
            {
                return ResourceManager.GetString("Msg0251", resourceCulture);
            }
        }

        internal static string Msg0252
        {
            get
            {
                return ResourceManager.GetString("Msg0252", resourceCulture);
            }
        }

        internal static string Msg0253
        {
            get
            {
                return ResourceManager.GetString("Msg0253", resourceCulture);
            }
        }

        internal static string Msg0254
        {
            get
            {
                return ResourceManager.GetString("Msg0254", resourceCulture);
            }
        }

        internal static string Msg0255
        {
            get
            {
                return ResourceManager.GetString("Msg0255", resourceCulture);
            }
        }

        internal static string Msg0256
        {
            get
            {
                return ResourceManager.GetString("Msg0256", resourceCulture);
            }
        }

        internal static string Msg0257
        {
            get
            {
                return ResourceManager.GetString("Msg0257", resourceCulture);
            }
        }

        internal static string Msg0258
        {
            get
            {
                return ResourceManager.GetString("Msg0258", resourceCulture);
            }
        }

        internal static string Msg0259
        {
            get
            {
                return ResourceManager.GetString("Msg0259", resourceCulture);
            }
        }

        internal static string Msg0260
        {
            get
            {
                return ResourceManager.GetString("Msg0260", resourceCulture);
            }
        }

        internal static string Msg0261
        {
            get
            {
                return ResourceManager.GetString("Msg0261", resourceCulture);
            }
        }

        internal static string Msg0262
        {
            get
            {
                return ResourceManager.GetString("Msg0262", resourceCulture);
            }
        }

        internal static string Msg0263
        {
            get
            {
                return ResourceManager.GetString("Msg0263", resourceCulture);
            }
        }

        internal static string Msg0264
        {
            get
            {
                return ResourceManager.GetString("Msg0264", resourceCulture);
            }
        }

        internal static string Msg0265
        {
            get
            {
                return ResourceManager.GetString("Msg0265", resourceCulture);
            }
        }

        internal static string Msg0266
        {
            get
            {
                return ResourceManager.GetString("Msg0266", resourceCulture);
            }
        }

        internal static string Msg0267
        {
            get
            {
                return ResourceManager.GetString("Msg0267", resourceCulture);
            }
        }

        internal static string Msg0268
        {
            get
            {
                return ResourceManager.GetString("Msg0268", resourceCulture);
            }
        }

        internal static string Msg0269
        {
            get
            {
                return ResourceManager.GetString("Msg0269", resourceCulture);
            }
        }

        internal static string Msg0270
        {
            get
            {
                return ResourceManager.GetString("Msg0270", resourceCulture);
            }
        }

        internal static string Msg0271
        {
            get
            {
                return ResourceManager.GetString("Msg0271", resourceCulture);
            }
        }

        internal static string Msg0272
        {
            get
            {
                return ResourceManager.GetString("Msg0272", resourceCulture);
            }
        }

        internal static string Msg0273
        {
            get
            {
                return ResourceManager.GetString("Msg0273", resourceCulture);
            }
        }

        internal static string Msg0274
        {
            get
            {
                return ResourceManager.GetString("Msg0274", resourceCulture);
            }
        }

        internal static string Msg0275
        {
            get
            {
                return ResourceManager.GetString("Msg0275", resourceCulture);
            }
        }

        internal static string Msg0276
        {
            get
            {
                return ResourceManager.GetString("Msg0276", resourceCulture);
            }
        }

        internal static string Msg0277
        {
            get
            {
                return ResourceManager.GetString("Msg0277", resourceCulture);
            }
        }

        internal static string Msg0278
        {
            get
            {
                return ResourceManager.GetString("Msg0278", resourceCulture);
            }
        }

        internal static string Msg0279
        {
            get
            {
                return ResourceManager.GetString("Msg0279", resourceCulture);
            }
        }

        internal static string Msg0280
        {
            get
            {
                return ResourceManager.GetString("Msg0280", resourceCulture);
            }
        }

        internal static string Msg0281
        {
            get
            {
                return ResourceManager.GetString("Msg0281", resourceCulture);
            }
        }

        internal static string Msg0282
        {
            get
            {
                return ResourceManager.GetString("Msg0282", resourceCulture);
            }
        }

        internal static string Msg0283
        {
            get
            {
                return ResourceManager.GetString("Msg0283", resourceCulture);
            }
        }

        internal static string Msg0284
        {
            get
            {
                return ResourceManager.GetString("Msg0284", resourceCulture);
            }
        }

        internal static string Msg0285
        {
            get
            {
                return ResourceManager.GetString("Msg0285", resourceCulture);
            }
        }

        internal static string Msg0286
        {
            get
            {
                return ResourceManager.GetString("Msg0286", resourceCulture);
            }
        }

        internal static string Msg0287
        {
            get
            {
                return ResourceManager.GetString("Msg0287", resourceCulture);
            }
        }

        internal static string Msg0288
        {
            get
            {
                return ResourceManager.GetString("Msg0288", resourceCulture);
            }
        }

        internal static string Msg0289
        {
            get
            {
                return ResourceManager.GetString("Msg0289", resourceCulture);
            }
        }

        internal static string Msg0290
        {
            get
            {
                return ResourceManager.GetString("Msg0290", resourceCulture);
            }
        }

        internal static string Msg0291
        {
            get
            {
                return ResourceManager.GetString("Msg0291", resourceCulture);
            }
        }

        internal static string Msg0292
        {
            get
            {
                return ResourceManager.GetString("Msg0292", resourceCulture);
            }
        }

        internal static string Msg0293
        {
            get
            {
                return ResourceManager.GetString("Msg0293", resourceCulture);
            }
        }

        internal static string Msg0294
        {
            get
            {
                return ResourceManager.GetString("Msg0294", resourceCulture);
            }
        }

        internal static string Msg0295
        {
            get
            {
                return ResourceManager.GetString("Msg0295", resourceCulture);
            }
        }

        internal static string Msg0296
        {
            get
            {
                return ResourceManager.GetString("Msg0296", resourceCulture);
            }
        }

        internal static string Msg0297
        {
            get
            {
                return ResourceManager.GetString("Msg0297", resourceCulture);
            }
        }

        internal static string Msg0298
        {
            get
            {
                return ResourceManager.GetString("Msg0298", resourceCulture);
            }
        }

        internal static string Msg0299
        {
            get
            {
                return ResourceManager.GetString("Msg0299", resourceCulture);
            }
        }

        internal static string Msg0300
        {
            get
            {
                return ResourceManager.GetString("Msg0300", resourceCulture);
            }
        }

        internal static string Msg0301
        {
            get
            {
                return ResourceManager.GetString("Msg0301", resourceCulture);
            }
        }

        internal static string Msg0302
        {
            get
            {
                return ResourceManager.GetString("Msg0302", resourceCulture);
            }
        }

        internal static string Msg0303
        {
            get
            {
                return ResourceManager.GetString("Msg0303", resourceCulture);
            }
        }

        internal static string Msg0304
        {
            get
            {
                return ResourceManager.GetString("Msg0304", resourceCulture);
            }
        }

        internal static string Msg0305
        {
            get
            {
                return ResourceManager.GetString("Msg0305", resourceCulture);
            }
        }

        internal static string Msg0306
        {
            get
            {
                return ResourceManager.GetString("Msg0306", resourceCulture);
            }
        }

        internal static string Msg0307
        {
            get
            {
                return ResourceManager.GetString("Msg0307", resourceCulture);
            }
        }

        internal static string Msg0308
        {
            get
            {
                return ResourceManager.GetString("Msg0308", resourceCulture);
            }
        }

        internal static string Msg0309
        {
            get
            {
                return ResourceManager.GetString("Msg0309", resourceCulture);
            }
        }

        internal static string Msg0310
        {
            get
            {
                return ResourceManager.GetString("Msg0310", resourceCulture);
            }
        }

        internal static string Msg0311
        {
            get
            {
                return ResourceManager.GetString("Msg0311", resourceCulture);
            }
        }

        internal static string Msg0312
        {
            get
            {
                return ResourceManager.GetString("Msg0312", resourceCulture);
            }
        }

        internal static string Msg0313
        {
            get
            {
                return ResourceManager.GetString("Msg0313", resourceCulture);
            }
        }

        internal static string Msg0314
        {
            get
            {
                return ResourceManager.GetString("Msg0314", resourceCulture);
            }
        }

        internal static string Msg0315
        {
            get
            {
                return ResourceManager.GetString("Msg0315", resourceCulture);
            }
        }

        internal static string Msg0316
        {
            get
            {
                return ResourceManager.GetString("Msg0316", resourceCulture);
            }
        }

        internal static string Msg0317
        {
            get
            {
                return ResourceManager.GetString("Msg0317", resourceCulture);
            }
        }

        internal static string Msg0318
        {
            get
            {
                return ResourceManager.GetString("Msg0318", resourceCulture);
            }
        }

        internal static string Msg0319
        {
            get
            {
                return ResourceManager.GetString("Msg0319", resourceCulture);
            }
        }

        internal static string Msg0320
        {
            get
            {
                return ResourceManager.GetString("Msg0320", resourceCulture);
            }
        }

        internal static string Msg0321
        {
            get
            {
                return ResourceManager.GetString("Msg0321", resourceCulture);
            }
        }

        internal static string Msg0322
        {
            get
            {
                return ResourceManager.GetString("Msg0322", resourceCulture);
            }
        }

        internal static string Msg0323
        {
            get
            {
                return ResourceManager.GetString("Msg0323", resourceCulture);
            }
        }

        internal static string Msg0324
        {
            get
            {
                return ResourceManager.GetString("Msg0324", resourceCulture);
            }
        }

        internal static string Msg0325
        {
            get
            {
                return ResourceManager.GetString("Msg0325", resourceCulture);
            }
        }

        internal static string Msg0326
        {
            get
            {
                return ResourceManager.GetString("Msg0326", resourceCulture);
            }
        }

        internal static string Msg0327
        {
            get
            {
                return ResourceManager.GetString("Msg0327", resourceCulture);
            }
        }

        internal static string Msg0328
        {
            get
            {
                return ResourceManager.GetString("Msg0328", resourceCulture);
            }
        }

        internal static string Msg0329
        {
            get
            {
                return ResourceManager.GetString("Msg0329", resourceCulture);
            }
        }

        internal static string Msg0330
        {
            get
            {
                return ResourceManager.GetString("Msg0330", resourceCulture);
            }
        }

        internal static string Msg0331
        {
            get
            {
                return ResourceManager.GetString("Msg0331", resourceCulture);
            }
        }
    }
}
