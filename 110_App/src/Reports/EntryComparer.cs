/*
 * Orders creditor rows by Number, then ModifiedDate, then Rank, with a null column read as a low
 * default. A small node type holds a kind byte, a level byte and a list of rows. A report class
 * passes five Guids and fixed defaults to its base constructor.
 */
using CreditorRegistry;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Runtime.InteropServices;

namespace Reports {
    [ComVisible(true)]
    public class EntryComparer : IComparer<CreditorRegistryDataSet.CreditorRow2> {
        public EntryComparer() {
        }
        /// <summary>
        /// Sorts ascending. A later key decides only when every earlier key is equal.
        /// </summary>
        public int Compare(CreditorRegistryDataSet.CreditorRow2 x, CreditorRegistryDataSet.CreditorRow2 y) {
            // If IsColBNull is true the row gets -1, so it sorts before rows whose Number is above
            // -1.
            long xNumber = -1;
            if (!x.IsColBNull()) {
                xNumber = x.Number;
            }
            long yNumber = -1;
            if (!y.IsColBNull()) {
                yNumber = y.Number;
            }
            if (xNumber == yNumber) {
                // MinValue stands in when IsColcNull is true, so such rows come first among rows
                // with equal Numbers.
                DateTime xDate = System.DateTime.MinValue;
                if (!x.IsColcNull()) {
                    xDate = x.ModifiedDate;
                }
                DateTime yDate = System.DateTime.MinValue;
                if (!y.IsColcNull()) {
                    yDate = y.ModifiedDate;
                }
                if (System.DateTime.Compare(xDate, yDate) == 0) {
                    long xRank = -1;
                    if (!x.IsColINull()) {
                        xRank = x.Rank;
                    }
                    long yRank = -1;
                    if (!y.IsColINull()) {
                        yRank = y.Rank;
                    }
                    return xRank.CompareTo(yRank);
                } else {
                    return System.DateTime.Compare(xDate, yDate);
                }
            } else {
                return xNumber.CompareTo(yNumber);
            }
        }
    }
}
namespace Reporting2 {
    [ComVisible(true)]
    public class Node {
        public byte Kind;
        public byte Level;
        public List<CreditorRegistryDataSet.CreditorRow> Children;
        public Node(byte kind, byte level, List<CreditorRegistryDataSet.CreditorRow> children) {
            Kind = kind;
            Level = level;
            // Kinds 1 and 2 get Level 1 whatever level was passed; for other kinds the level
            // argument is kept.
            if (Kind == 1 || Kind == 2) {
                Level = 1;
            }
            Children = children;
        }
    }
}
namespace App.Reporting2 {
    class GuidRecord : Reports.ReportBase {
        /// <summary>
        /// The base receives fifth as its fourth argument and fourth as its fifth.
        /// </summary>
        public GuidRecord(Guid first, Guid second, Guid third, Guid fourth, Guid fifth) : base(first, second, third, fifth, fourth, false, System.DateTime.MinValue, false) {
        }
    }
}
