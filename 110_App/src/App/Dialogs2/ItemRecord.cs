/*
 * Carries an item's title, total, count, owner and session ids, creation time and an active flag
 * as settable properties; ParentRef is the only nullable member, so an item can exist without a
 * parent reference.
 */
using GARTARO.Domain;
using GARTARO.Domain.EFRSB.DataMessage.Answer;
using GARTARO.Domain.EFRSB.DataMessage.Request;
using System;
using System.Data.OleDb;
using AmaCore;
using GARTARO.FileStore.Forms.ModelReport;
using Ionic.Zlib;
using System.Security.Cryptography;
using Npgsql;
using NpgsqlTypes;

namespace App.Dialogs2
{
    public class ItemRecord
    {
        public string Title { get; set; }
        public decimal Total { get; set; }
        public Guid OwnerId { get; set; }
        public Guid? ParentRef { get; set; }
        public int Count { get; set; }
        public DateTime CreatedAt { get; set; }
        public Guid SessionId { get; set; }
        public bool IsActive { get; set; }
    }
}
