#pragma warning disable 1591

namespace CreditorRegistry {
    public partial class ManagerProcedureDataSet : System.Data.DataSet {
        public partial class ManagerProcedureRow : System.Data.DataRow {

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public short ShortValue1 {
                get {
                    if ((this.IsShortValue1Null() == true)) {
                        return ((short)(0));
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToShort(this[this.columnNames.ShortValue1Column]);
                    }
                }

                set {
                    this[this.columnNames.ShortValue1Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public short ShortValue2 {
                get {
                    if ((this.IsShortValue2Null() == true)) {
                        return ((short)(0));
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToShort(this[this.columnNames.ShortValue2Column]);
                    }
                }

                set {
                    this[this.columnNames.ShortValue2Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue1 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue1Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwg(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue1Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue2 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue2Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwH(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue2Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue3 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue3Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwh(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue3Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid IdentifierValue1 {
                get {
                    try {
                        object cellValue = this[this.columnNames.IdentifierValue1Column];
                        if ((cellValue == null)) {
                            return default(global::System.Guid);
                        }
                        return ((global::System.Guid)(cellValue));
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwI(), e);
                    }
                }

                set {
                    this[this.columnNames.IdentifierValue1Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue1 {
                get {
                    if ((this.IsColumn01Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue1Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue1Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue4 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue4Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwi(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue4Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue5 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue5Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwJ(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue5Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue6 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue6Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwj(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue6Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid IdentifierValue2 {
                get {
                    try {
                        object cellValue = this[this.columnNames.IdentifierValue2Column];
                        if ((cellValue == null)) {
                            return default(global::System.Guid);
                        }
                        return ((global::System.Guid)(cellValue));
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwK(), e);
                    }
                }

                set {
                    this[this.columnNames.IdentifierValue2Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public bool FlagValue1 {
                get {
                    if ((this.IsColumn06Null() == true)) {
                        return false;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(this[this.columnNames.FlagValue1Column]);
                    }
                }

                set {
                    this[this.columnNames.FlagValue1Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue2 {
                get {
                    if ((this.IsColumn07Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue2Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue2Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid IdentifierValue3 {
                get {
                    try {
                        object cellValue = this[this.columnNames.IdentifierValue3Column];
                        if ((cellValue == null)) {
                            return default(global::System.Guid);
                        }
                        return ((global::System.Guid)(cellValue));
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwk(), e);
                    }
                }

                set {
                    this[this.columnNames.IdentifierValue3Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue3 {
                get {
                    if ((this.IsColumn09Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue3Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue3Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue4 {
                get {
                    if ((this.IsColumn10Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue4Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue4Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid IdentifierValue4 {
                get {
                    try {
                        object cellValue = this[this.columnNames.IdentifierValue4Column];
                        if ((cellValue == null)) {
                            return default(global::System.Guid);
                        }
                        return ((global::System.Guid)(cellValue));
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwL(), e);
                    }
                }

                set {
                    this[this.columnNames.IdentifierValue4Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public double AmountValue1 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(this[this.columnNames.AmountValue1Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwl(), e);
                    }
                }

                set {
                    this[this.columnNames.AmountValue1Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue7 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue7Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwM(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue7Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue5 {
                get {
                    if ((this.IsColumn14Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue5Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue5Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue8 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue8Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwm(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue8Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue9 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue9Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwN(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue9Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue10 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue10Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwn(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue10Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid IdentifierValue5 {
                get {
                    try {
                        object cellValue = this[this.columnNames.IdentifierValue5Column];
                        if ((cellValue == null)) {
                            return default(global::System.Guid);
                        }
                        return ((global::System.Guid)(cellValue));
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwO(), e);
                    }
                }

                set {
                    this[this.columnNames.IdentifierValue5Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue6 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue6Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwo(), e);
                    }
                }

                set {
                    this[this.columnNames.TextValue6Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid IdentifierValue6 {
                get {
                    try {
                        object cellValue = this[this.columnNames.IdentifierValue6Column];
                        if ((cellValue == null)) {
                            return default(global::System.Guid);
                        }
                        return ((global::System.Guid)(cellValue));
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwP(), e);
                    }
                }

                set {
                    this[this.columnNames.IdentifierValue6Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue7 {
                get {
                    if ((this.IsColumn21Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue7Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue7Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue8 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue8Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwp(), e);
                    }
                }

                set {
                    this[this.columnNames.TextValue8Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue9 {
                get {
                    if ((this.IsColumn23Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue9Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue9Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue10 {
                get {
                    if ((this.IsColumn24Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue10Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue10Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue11 {
                get {
                    if ((this.IsColumn25Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue11Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue11Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue12 {
                get {
                    if ((this.IsColumn26Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue12Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue12Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid IdentifierValue7 {
                get {
                    try {
                        object cellValue = this[this.columnNames.IdentifierValue7Column];
                        if ((cellValue == null)) {
                            return default(global::System.Guid);
                        }
                        return ((global::System.Guid)(cellValue));
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwQ(), e);
                    }
                }

                set {
                    this[this.columnNames.IdentifierValue7Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue11 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue11Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwq(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue11Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue12 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.DateValue12Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwR(), e);
                    }
                }

                set {
                    this[this.columnNames.DateValue12Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue13 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue13Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwr(), e);
                    }
                }

                set {
                    this[this.columnNames.TextValue13Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue14 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue14Column]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwS(), e);
                    }
                }

                set {
                    this[this.columnNames.TextValue14Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue15 {
                get {
                    if ((this.IsColumn32Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue15Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue15Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue16 {
                get {
                    if ((this.IsColumn33Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue16Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue16Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue17 {
                get {
                    if ((this.IsColumn34Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.TextValue17Column]);
                    }
                }

                set {
                    this[this.columnNames.TextValue17Column] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public string TextValue18 {
                get {
                    if ((this.IsColumn35Null() == true)) {
                        return string.Empty;
                    }
                    else {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this[this.columnNames.Column01]);
                    }
                }

                set {
                    this[this.columnNames.Column01] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue13 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.Column02]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dws(), e);
                    }
                }

                set {
                    this[this.columnNames.Column02] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.DateTime DateValue14 {
                get {
                    try {
                        return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(this[this.columnNames.Column03]);
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwT(), e);
                    }
                }

                set {
                    this[this.columnNames.Column03] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid IdentifierValue8 {
                get {
                    try {
                        object cellValue = this[this.columnNames.Column04];
                        if ((cellValue == null)) {
                            return default(global::System.Guid);
                        }
                        return ((global::System.Guid)(cellValue));
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwt(), e);
                    }
                }

                set {
                    this[this.columnNames.Column04] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid IdentifierValue9 {
                get {
                    try {
                        object cellValue = this[this.columnNames.Column05];
                        if ((cellValue == null)) {
                            return default(global::System.Guid);
                        }
                        return ((global::System.Guid)(cellValue));
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.DwU(), e);
                    }
                }

                set {
                    this[this.columnNames.Column05] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCode()]
            [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "17.0.0.0")]
            public System.Guid IdentifierValue10 {
                get {
                    try {
                        object cellValue = this[this.columnNames.Column06];
                        if ((cellValue == null)) {
                            return default(global::System.Guid);
                        }
                        return ((global::System.Guid)(cellValue));
                    }
                    catch (System.InvalidCastException e) {
                        throw new System.Data.StrongTypingException(global::App.Resources.StringTable.Dwu(), e);
                    }
                }

                set {
                    this[this.columnNames.Column06] = value;
                }
            }
        }
    }
}
