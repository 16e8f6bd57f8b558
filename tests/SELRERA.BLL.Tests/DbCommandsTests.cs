using System;
using System.Globalization;
using System.Linq;
using System.Threading;
using SELRERA.DB.Attributes;
using SELRERA.DB.Utilities;
using Xunit;

public class DbCommandsTests
{
    [MapToTable("AccountTransaction")]
    public class Transaction
    {
        [TableKey, MapToField("transaction_id")]
        public Guid Id { get; set; }

        [MapToField("amount")]
        public decimal? Amount { get; set; }

        [MapToField("docdate")]
        public DateTime? DocDate { get; set; }
    }

    [Fact]
    public void UpdateSetsNullForAnEmptyProperty()
    {
        using (var db = new SchemaDatabase())
        using (var conn = db.Open())
        {
            var id = Guid.NewGuid();
            db.Insert("AccountTransaction", ("transaction_id", id), ("amount", 5m));
            using (var tx = conn.BeginTransaction())
            {
                conn.Update(new Transaction { Id = id }, tx);
                tx.Commit();
            }
            Assert.Null(db.Scalar("SELECT amount FROM AccountTransaction WHERE transaction_id = @p0", id));
        }
    }

    [Fact]
    public void SelectComparesWithAPropertyOfACapturedEntity()
    {
        using (var db = new SchemaDatabase())
        using (var conn = db.Open())
        {
            var id = Guid.NewGuid();
            db.Insert("AccountTransaction", ("transaction_id", id), ("amount", 5m));
            db.Insert("AccountTransaction", ("transaction_id", Guid.NewGuid()), ("amount", 7m));
            var wanted = new Transaction { Id = id };
            Assert.Equal(5m, Assert.Single(conn.Select<Transaction>(t => t.Id == wanted.Id).ToList()).Amount);
        }
    }

    [Fact]
    public void InsertOfSeveralRowsKeepsAmountsAndDatesUnderRussianCulture()
    {
        using (var db = new SchemaDatabase())
        using (var conn = db.Open())
        {
            Guid a = Guid.NewGuid(), b = Guid.NewGuid();
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("ru-RU");
            try
            {
                using (var tx = conn.BeginTransaction())
                {
                    conn.Insert(new[]
                    {
                        new Transaction { Id = a, Amount = 1.5m, DocDate = new DateTime(2024, 12, 3, 10, 0, 0) },
                        new Transaction { Id = b, Amount = 2m, DocDate = new DateTime(2024, 12, 4) }
                    }, tx);
                    tx.Commit();
                }
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
            Assert.Equal(1.5m, db.Scalar("SELECT amount FROM AccountTransaction WHERE transaction_id = @p0", a));
            Assert.Equal(new DateTime(2024, 12, 3, 10, 0, 0), db.Scalar("SELECT docdate FROM AccountTransaction WHERE transaction_id = @p0", a));
        }
    }
}
