namespace BelriBex.Common.DataSets {
    
    
    /// <summary>
    ///Represents a strongly typed in-memory cache of data.
    ///</summary>
    [global::System.Serializable()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    [global::System.ComponentModel.ToolboxItem(true)]
    [global::System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")]
    [global::System.Xml.Serialization.XmlRootAttribute("ReferenceTables")]
    [global::System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")]
    public partial class ReferenceTables : global::System.Data.DataSet {
        /// <summary>
        ///Represents the strongly named DataTable class.
        ///</summary>
        [global::System.Serializable()]
        [global::System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")]
        public  partial class PracticeSettingDataTable : global::System.Data.TypedTableBase<PracticeSettingRow> {
        }
        
        /// <summary>
        ///Represents strongly named DataRow class.
        ///</summary>
        public  partial class PracticeSettingRow : global::System.Data.DataRow {
            
            private PracticeSettingDataTable tablePracticeSetting;
            
            internal PracticeSettingRow(global::System.Data.DataRowBuilder rb) : 
                    base(rb) {
                this.tablePracticeSetting = ((PracticeSettingDataTable)(this.Table));
            }
            
            public System.Guid practiceListId {
                get {
                    return ((System.Guid)(this[this.tablePracticeSetting.practiceListIdColumn]));
                }
                set {
                    this[this.tablePracticeSetting.practiceListIdColumn] = value;
                }
            }
            
            public string LoginName {
                get {
                    try {
                        return ((string)(this[this.tablePracticeSetting.LoginNameColumn]));
                    }
                    catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("Value is either DBNull or of a different type than String.", e);
                    }
                }
                set {
                    this[this.tablePracticeSetting.LoginNameColumn] = value;
                }
            }
            
            public string PasswordText {
                get {
                    try {
                        return ((string)(this[this.tablePracticeSetting.PasswordTextColumn]));
                    }
                    catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("Value is either DBNull or of a different type than String.", e);
                    }
                }
                set {
                    this[this.tablePracticeSetting.PasswordTextColumn] = value;
                }
            }
            
            public string HistoryComment {
                get {
                    try {
                        return ((string)(this[this.tablePracticeSetting.HistoryCommentColumn]));
                    }
                    catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("Value is either DBNull or of a different type than String.", e);
                    }
                }
                set {
                    this[this.tablePracticeSetting.HistoryCommentColumn] = value;
                }
            }
            
            public int PatientOrder {
                get {
                    try {
                        return ((int)(this[this.tablePracticeSetting.PatientOrderColumn]));
                    }
                    catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("Value is either DBNull or of a different type than int.", e);
                    }
                }
                set {
                    this[this.tablePracticeSetting.PatientOrderColumn] = value;
                }
            }
            
            public string RelayerLogin {
                get {
                    try {
                        return ((string)(this[this.tablePracticeSetting.RelayerLoginColumn]));
                    }
                    catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("Value is either DBNull or of a different type than String.", e);
                    }
                }
                set {
                    this[this.tablePracticeSetting.RelayerLoginColumn] = value;
                }
            }

            public string RelayerPassword
            {
                get
                {
                    try
                    {
                        return ((string)(this[this.tablePracticeSetting.RelayerPasswordColumn]));
                    }
                    catch (global::System.InvalidCastException e)
                    {
                        throw new global::System.Data.StrongTypingException("Value is either DBNull or of a different type than String.", e);
                    }
                }
                set
                {
                    this[this.tablePracticeSetting.RelayerPasswordColumn] = value;
                }
            }

            public int TotalOrder {
                get {
                    try {
                        return ((int)(this[this.tablePracticeSetting.TotalOrderColumn]));
                    }
                    catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("Value is either DBNull or of a different type than int.", e);
                    }
                }
                set {
                    this[this.tablePracticeSetting.TotalOrderColumn] = value;
                }
            }
        }
    }
}
