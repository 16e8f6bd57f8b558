/*
 * Extends the text box column with five hook lists that let outside code decide how each cell is
 * edited, painted, stored and committed. Each override builds an args object with the row, this
 * column's index in its table style and the relevant value, calls any handlers, then reads the
 * args back. Edit may abort, Paint may swap brushes, font and text or skip drawing,
 * SetColumnValueAtRow stores whatever value the handlers left, and Commit writes the handlers'
 * text into the editing box before the base commit. Handler lists change through lock-free
 * compare-and-swap loops.
 */
namespace App.Grid {
    public class TextColumn : System.Windows.Forms.DataGridTextBoxColumn {
        /// <summary>
        /// Each field holds the combined delegate for one hook; null means no handlers.
        /// </summary>
        private CellPaintEventHandler cellPaint;
        private CellEditingEventHandler cellEditing;
        private CellCommitEventHandler cellCommit;
        private CellValueEventHandler cellValueSetting;
        private CellEventHandler cellValueChanged;
        /// <summary>
        /// All Add and Remove methods use the same loop: build the new list from the current value,
        /// store it only if the field has not changed in the meantime, and otherwise retry.
        /// </summary>
        public void AddCellPaint(CellPaintEventHandler handler) {
            CellPaintEventHandler newDelegate;
            CellPaintEventHandler currentDelegate;
            do {
                currentDelegate = cellPaint;
                newDelegate = (CellPaintEventHandler)System.Delegate.Combine(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref cellPaint, newDelegate, currentDelegate) != currentDelegate);
        }
        public void RemoveCellPaint(CellPaintEventHandler handler) {
            CellPaintEventHandler newDelegate;
            CellPaintEventHandler currentDelegate;
            do {
                currentDelegate = cellPaint;
                newDelegate = (CellPaintEventHandler)System.Delegate.Remove(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref cellPaint, newDelegate, currentDelegate) != currentDelegate);
        }
        public void AddCellEditing(CellEditingEventHandler handler) {
            CellEditingEventHandler newDelegate;
            CellEditingEventHandler currentDelegate;
            do {
                currentDelegate = cellEditing;
                newDelegate = (CellEditingEventHandler)System.Delegate.Combine(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref cellEditing, newDelegate, currentDelegate) != currentDelegate);
        }
        public void RemoveCellEditing(CellEditingEventHandler handler) {
            CellEditingEventHandler newDelegate;
            CellEditingEventHandler currentDelegate;
            do {
                currentDelegate = cellEditing;
                newDelegate = (CellEditingEventHandler)System.Delegate.Remove(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref cellEditing, newDelegate, currentDelegate) != currentDelegate);
        }
        public void AddCellCommit(CellCommitEventHandler handler) {
            CellCommitEventHandler newDelegate;
            CellCommitEventHandler currentDelegate;
            do {
                currentDelegate = cellCommit;
                newDelegate = (CellCommitEventHandler)System.Delegate.Combine(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref cellCommit, newDelegate, currentDelegate) != currentDelegate);
        }
        public void RemoveCellCommit(CellCommitEventHandler handler) {
            CellCommitEventHandler newDelegate;
            CellCommitEventHandler currentDelegate;
            do {
                currentDelegate = cellCommit;
                newDelegate = (CellCommitEventHandler)System.Delegate.Remove(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref cellCommit, newDelegate, currentDelegate) != currentDelegate);
        }
        public void AddCellValueSetting(CellValueEventHandler handler) {
            CellValueEventHandler newDelegate;
            CellValueEventHandler currentDelegate;
            do {
                currentDelegate = cellValueSetting;
                newDelegate = (CellValueEventHandler)System.Delegate.Combine(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref cellValueSetting, newDelegate, currentDelegate) != currentDelegate);
        }
        public void RemoveCellValueSetting(CellValueEventHandler handler) {
            CellValueEventHandler newDelegate;
            CellValueEventHandler currentDelegate;
            do {
                currentDelegate = cellValueSetting;
                newDelegate = (CellValueEventHandler)System.Delegate.Remove(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref cellValueSetting, newDelegate, currentDelegate) != currentDelegate);
        }
        public void AddCellValueChanged(CellEventHandler handler) {
            CellEventHandler newDelegate;
            CellEventHandler currentDelegate;
            do {
                currentDelegate = cellValueChanged;
                newDelegate = (CellEventHandler)System.Delegate.Combine(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref cellValueChanged, newDelegate, currentDelegate) != currentDelegate);
        }
        public void RemoveCellValueChanged(CellEventHandler handler) {
            CellEventHandler newDelegate;
            CellEventHandler currentDelegate;
            do {
                currentDelegate = cellValueChanged;
                newDelegate = (CellEventHandler)System.Delegate.Remove(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref cellValueChanged, newDelegate, currentDelegate) != currentDelegate);
        }
        protected override void Edit(System.Windows.Forms.CurrencyManager source, int rowNum, System.Drawing.Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible) {
            // The column's position in its table style, looked up on every call; IndexOf gives -1
            // if the column is not in the style.
            int columnIndex = this.DataGridTableStyle.GridColumnStyles.IndexOf(this);
            global::Contracts.Mapping.CellEditingEventArgs args = new global::Contracts.Mapping.CellEditingEventArgs(rowNum, columnIndex, this.GetColumnValueAtRow(source, rowNum), source);
            if (cellEditing != null) {
                cellEditing.Invoke(this, args);
            }
            // RowIndex() on the editing args returns the cancel flag, which starts true. The edit
            // is aborted unless a handler calls Cancel(false), so with no handlers every edit is
            // aborted.
            if (args.RowIndex()) {
                this.Abort(rowNum);
                return;
            }
            base.Edit(source, rowNum, bounds, readOnly, instantText, cellIsVisible);
        }
        protected override void Paint(System.Drawing.Graphics graphics, System.Drawing.Rectangle bounds, System.Windows.Forms.CurrencyManager source, int rowNum, System.Drawing.Brush backBrush, System.Drawing.Brush foreBrush, bool alignToRight) {
            int columnIndex = this.DataGridTableStyle.GridColumnStyles.IndexOf(this);
            // Handlers run first; their brushes, font and text are read back below.
            global::Contracts.Mapping.CellPaintEventArgs args = new global::Contracts.Mapping.CellPaintEventArgs(rowNum, columnIndex, this.GetColumnValueAtRow(source, rowNum), source);
            if (cellPaint != null) {
                cellPaint.Invoke(this, args);
            }
            try {
                bool paintDefault = true;
                // On the current row the background is always light gray, and any handler
                // background brush is ignored; the foreground is the handler's brush or dark red.
                // Other rows take each handler brush that is not null.
                if (source.Position == rowNum) {
                    backBrush = GridBrushes.LightGrayBrush;
                    if (args.ForeBrush() != null) {
                        foreBrush = args.ForeBrush();
                    } else {
                        foreBrush = GridBrushes.DarkRedBrush;
                    }
                } else {
                    if (args.BackBrush() != null) {
                        backBrush = args.BackBrush();
                    }
                    if (args.ForeBrush() != null) {
                        foreBrush = args.ForeBrush();
                    }
                }
                // Custom drawing happens when a handler set a font or non-empty text; otherwise
                // the base column paints, unless UseDefaultPaint() is false.
                if (args.Font() != null || args.Text() != string.Empty) {
                    graphics.FillRectangle(backBrush, bounds);
                    try {
                        System.Drawing.Font font;
                        if (args.Font() == null) {
                            font = this.DataGridTableStyle.DataGrid.Font;
                        } else {
                            font = args.Font();
                        }
                        // Character width comes from measuring the string table's sample string
                        // with a 20-pixel layout width and rounding up; it is then used as a fixed
                        // width for truncation.
                        System.Drawing.SizeF charSize = graphics.MeasureString(App.Resources.StringTable.MeasureSample(), font, 20, System.Drawing.StringFormat.GenericTypographic);
                        int charWidth = (int)System.Math.Ceiling((double)charSize.Width);
                        string text;
                        // Without handler text, the cell value is formatted through a composite
                        // format that places the column's Format between the string table's prefix
                        // and suffix, or with plain ToString() when Format is empty.
                        if (args.Text() == string.Empty) {
                            if (Format != string.Empty) {
                                text = string.Format(App.Resources.StringTable.FormatPrefix() + Format + App.Resources.StringTable.FormatSuffix(), this.GetColumnValueAtRow(source, rowNum));
                            } else {
                                text = this.GetColumnValueAtRow(source, rowNum).ToString();
                            }
                        } else {
                            text = args.Text();
                        }
                        // Cuts the text to as many characters as fit at that width. Example:
                        // bounds 75 wide and a char width of 8 give 75 / 8 = 9, so a 12-character
                        // value shows its first 9 characters.
                        int length = System.Math.Min(text.Length, bounds.Width / charWidth);
                        try {
                            // GridColumnStyles[columnIndex] is this column, so this reads its own
                            // Alignment.
                            if (this.DataGridTableStyle.GridColumnStyles[columnIndex].Alignment == System.Windows.Forms.HorizontalAlignment.Left) {
                                // Left-aligned text is drawn at a point two pixels below the top
                                // edge, with no clipping rectangle.
                                graphics.DrawString(text.Substring(0, length), font, foreBrush, (float)bounds.X, (float)(bounds.Y + 2));
                            } else {
                                // Other alignments draw inside the cell rectangle without
                                // wrapping: Right maps to Far and Center to Center.
                                System.Drawing.StringFormat stringFormat = new System.Drawing.StringFormat(System.Drawing.StringFormatFlags.NoWrap);
                                System.Windows.Forms.HorizontalAlignment alignment = this.DataGridTableStyle.GridColumnStyles[columnIndex].Alignment;
                                if (alignment != System.Windows.Forms.HorizontalAlignment.Right) {
                                    if (alignment == System.Windows.Forms.HorizontalAlignment.Center) {
                                        stringFormat.Alignment = System.Drawing.StringAlignment.Center;
                                    }
                                } else {
                                    stringFormat.Alignment = System.Drawing.StringAlignment.Far;
                                }
                                graphics.DrawString(text.Substring(0, length), font, foreBrush, (System.Drawing.RectangleF)bounds, stringFormat);
                            }
                        } catch (System.Exception ex) {
                            // Drawing errors are written to the console, and any other failure in
                            // the custom branch is swallowed by the outer catch. In both cases the
                            // base painter is still skipped.
                            System.Console.WriteLine(ex.Message.ToString());
                        }
                    } catch {
                    }
                    paintDefault = false;
                }
                // A handler can also turn default painting off outright; with no custom font or
                // text, this column then draws nothing for the cell.
                if (!args.UseDefaultPaint()) {
                    paintDefault = false;
                }
                if (paintDefault) {
                    base.Paint(graphics, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
                }
            } finally {
                // Brushes and a font that the args report as owned are disposed here, after
                // drawing and even if drawing threw, so handlers must not keep them.
                if (args != null) {
                    if (args.OwnsBackBrush()) {
                        args.BackBrush().Dispose();
                    }
                    if (args.OwnsForeBrush()) {
                        args.ForeBrush().Dispose();
                    }
                    if (args.OwnsFont()) {
                        args.Font().Dispose();
                    }
                }
            }
        }
        /// <summary>
        /// Handlers may replace the value. On CellValueEventArgs, ColumnIndex() returns that value,
        /// not an index, because the subclass hides the base method.
        /// </summary>
        protected override void SetColumnValueAtRow(System.Windows.Forms.CurrencyManager source, int rowNum, object value) {
            int columnIndex = this.DataGridTableStyle.GridColumnStyles.IndexOf(this);
            global::Contracts.Mapping.CellValueEventArgs valueArgs = new global::Contracts.Mapping.CellValueEventArgs(rowNum, columnIndex, source, value);
            if (cellValueSetting != null) {
                cellValueSetting.Invoke(this, valueArgs);
            }
            // The changed event fires only after the base column has stored the value, and carries
            // row and column data but no value.
            base.SetColumnValueAtRow(source, rowNum, valueArgs.ColumnIndex());
            CellEventArgs changedArgs = new CellEventArgs(rowNum, columnIndex, source);
            if (cellValueChanged != null) {
                cellValueChanged.Invoke(this, changedArgs);
            }
        }
        protected override bool Commit(System.Windows.Forms.CurrencyManager dataSource, int rowNum) {
            // Handlers run only while an editing text box exists. They receive its text and may
            // rewrite it, and the box is set to their result before base.Commit reads it.
            if (TextBox != null) {
                int columnIndex = this.DataGridTableStyle.GridColumnStyles.IndexOf(this);
                global::Contracts.Mapping.CellCommitEventArgs args = new global::Contracts.Mapping.CellCommitEventArgs(rowNum, columnIndex, dataSource, TextBox.Text);
                if (cellCommit != null) {
                    cellCommit.Invoke(this, args);
                }
                TextBox.Text = args.Text();
            }
            return base.Commit(dataSource, rowNum);
        }
        public TextColumn() {
        }
    }
}
