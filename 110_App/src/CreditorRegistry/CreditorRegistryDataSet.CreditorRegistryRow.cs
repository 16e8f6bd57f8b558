namespace CreditorRegistry {
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Data;
    using System.Diagnostics;
    using System.Xml.Serialization;
    using App.Resources;

    public partial class CreditorRegistryDataSet : DataSet {
        /// <summary>
        ///Represents strongly named DataRow class.
        ///</summary>
        public partial class CreditorRegistryRow : DataRow {
            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid CreditorId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column01]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZK(), e);
                    }
                }
                set {
                    this[this.table.Column01] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string CreditorCode {
                get {
                    if ((this.IsFlagNull() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column02]));
                    }
                }
                set {
                    this[this.table.Column02] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid ContactId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column03]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZk(), e);
                    }
                }
                set {
                    this[this.table.Column03] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public byte StatusCode {
                get {
                    try {
                        return ((byte)(this[this.table.Column04]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZL(), e);
                    }
                }
                set {
                    this[this.table.Column04] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string StatusText {
                get {
                    if ((this.IsColumn04Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column05]));
                    }
                }
                set {
                    this[this.table.Column05] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public byte Priority {
                get {
                    if ((this.IsColumn05Null() == true)) {
                        return ((byte)(1));
                    }
                    else {
                        return ((byte)(this[this.table.Column06]));
                    }
                }
                set {
                    this[this.table.Column06] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid OwnerId2 {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column07]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZl(), e);
                    }
                }
                set {
                    this[this.table.Column07] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid BranchId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column08]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZM(), e);
                    }
                }
                set {
                    this[this.table.Column08] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public long Sequence {
                get {
                    try {
                        return ((long)(this[this.table.Column09]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZm(), e);
                    }
                }
                set {
                    this[this.table.Column09] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Name2 {
                get {
                    if ((this.IsColumn09Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column10]));
                    }
                }
                set {
                    this[this.table.Column10] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Alias {
                get {
                    if ((this.IsColumn10Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column11]));
                    }
                }
                set {
                    this[this.table.Column11] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Street {
                get {
                    if ((this.IsColumn11Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column12]));
                    }
                }
                set {
                    this[this.table.Column12] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string City3 {
                get {
                    if ((this.IsColumn12Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column13]));
                    }
                }
                set {
                    this[this.table.Column13] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string PostalCode {
                get {
                    if ((this.IsColumn13Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column14]));
                    }
                }
                set {
                    this[this.table.Column14] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Region2 {
                get {
                    if ((this.IsColumn14Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column15]));
                    }
                }
                set {
                    this[this.table.Column15] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Country {
                get {
                    if ((this.IsColumn15Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column16]));
                    }
                }
                set {
                    this[this.table.Column16] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Phone3 {
                get {
                    if ((this.IsColumn16Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column17]));
                    }
                }
                set {
                    this[this.table.Column17] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Fax {
                get {
                    if ((this.IsColumn17Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column18]));
                    }
                }
                set {
                    this[this.table.Column18] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Email2 {
                get {
                    if ((this.IsColumn18Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column19]));
                    }
                }
                set {
                    this[this.table.Column19] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Website {
                get {
                    if ((this.IsColumn19Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column20]));
                    }
                }
                set {
                    this[this.table.Column20] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Notes3 {
                get {
                    if ((this.IsColumn20Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column21]));
                    }
                }
                set {
                    this[this.table.Column21] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string BankName {
                get {
                    if ((this.IsColumn21Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column22]));
                    }
                }
                set {
                    this[this.table.Column22] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string BankAccount {
                get {
                    if ((this.IsColumn22Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column23]));
                    }
                }
                set {
                    this[this.table.Column23] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid ReferenceId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column24]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZN(), e);
                    }
                }
                set {
                    this[this.table.Column24] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Reference {
                get {
                    if ((this.IsColumn24Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column25]));
                    }
                }
                set {
                    this[this.table.Column25] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Currency {
                get {
                    if ((this.IsColumn25Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column26]));
                    }
                }
                set {
                    this[this.table.Column26] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public decimal Balance3 {
                get {
                    if ((this.IsColumn26Null() == true)) {
                        return ((decimal)(0.0M));
                    }
                    else {
                        return ((decimal)(this[this.table.Column27]));
                    }
                }
                set {
                    this[this.table.Column27] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public decimal CreditLimit {
                get {
                    if ((this.IsColumn27Null() == true)) {
                        return ((decimal)(0.0M));
                    }
                    else {
                        return ((decimal)(this[this.table.Column28]));
                    }
                }
                set {
                    this[this.table.Column28] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsActive3 {
                get {
                    if ((this.IsColumn28Null() == true)) {
                        return false;
                    }
                    else {
                        return ((bool)(this[this.table.Column29]));
                    }
                }
                set {
                    this[this.table.Column29] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsBlocked {
                get {
                    if ((this.IsColumn29Null() == true)) {
                        return false;
                    }
                    else {
                        return ((bool)(this[this.table.Column30]));
                    }
                }
                set {
                    this[this.table.Column30] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime CreatedDate2 {
                get {
                    try {
                        return ((System.DateTime)(this[this.table.Column31]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZn(), e);
                    }
                }
                set {
                    this[this.table.Column31] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Description {
                get {
                    if ((this.IsColumn31Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column32]));
                    }
                }
                set {
                    this[this.table.Column32] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Remarks {
                get {
                    if ((this.IsColumn32Null() == true)) {
                        return System.String.Empty;
                    }
                    else {
                        return ((string)(this[this.table.Column33]));
                    }
                }
                set {
                    this[this.table.Column33] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsApproved {
                get {
                    if ((this.IsColumn33Null() == true)) {
                        return false;
                    }
                    else {
                        return ((bool)(this[this.table.Column34]));
                    }
                }
                set {
                    this[this.table.Column34] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid ParentId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column35]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZO(), e);
                    }
                }
                set {
                    this[this.table.Column35] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid GroupId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column36]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZo(), e);
                    }
                }
                set {
                    this[this.table.Column36] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid ProfileId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column37]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZP(), e);
                    }
                }
                set {
                    this[this.table.Column37] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid ContractId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column38]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZp(), e);
                    }
                }
                set {
                    this[this.table.Column38] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid AgentId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column39]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZQ(), e);
                    }
                }
                set {
                    this[this.table.Column39] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid AccountId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column40]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZq(), e);
                    }
                }
                set {
                    this[this.table.Column40] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsExempt {
                get {
                    if ((this.IsColumn40Null() == true)) {
                        return false;
                    }
                    else {
                        return ((bool)(this[this.table.Column41]));
                    }
                }
                set {
                    this[this.table.Column41] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public ushort Rank {
                get {
                    if ((this.IsColumn41Null() == true)) {
                        return ((ushort)(0));
                    }
                    else {
                        return ((ushort)(this[this.table.Column42]));
                    }
                }
                set {
                    this[this.table.Column42] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime ModifiedDate2 {
                get {
                    try {
                        return ((System.DateTime)(this[this.table.Column43]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZR(), e);
                    }
                }
                set {
                    this[this.table.Column43] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid SourceId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column44]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZr(), e);
                    }
                }
                set {
                    this[this.table.Column44] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsForeign {
                get {
                    if ((this.IsColumn44Null() == true)) {
                        return false;
                    }
                    else {
                        return ((bool)(this[this.table.Column45]));
                    }
                }
                set {
                    this[this.table.Column45] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid SupplierId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column46]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZS(), e);
                    }
                }
                set {
                    this[this.table.Column46] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsVerified {
                get {
                    if ((this.IsColumn46Null() == true)) {
                        return false;
                    }
                    else {
                        return ((bool)(this[this.table.Column47]));
                    }
                }
                set {
                    this[this.table.Column47] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid ClassId {
                get {
                    try {
                        return ((System.Guid)(this[this.table.Column48]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZs(), e);
                    }
                }
                set {
                    this[this.table.Column48] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string Language {
                get {
                    try {
                        return ((string)(this[this.table.Column49]));
                    }
                    catch (InvalidCastException e) {
                        throw new StrongTypingException(StringTable.DZT(), e);
                    }
                }
                set {
                    this[this.table.Column49] = value;
                }
            }

            [DebuggerNonUserCode()]
            [GeneratedCode("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool IsDeleted {
                get {
                    if ((this.IsColumn49Null() == true)) {
                        return false;
                    }
                    else {
                        return ((bool)(this[this.table.Column50]));
                    }
                }
                set {
                    this[this.table.Column50] = value;
                }
            }
        }
    }
}
