/*
 * JSON shapes for lookup results. Properties serialize under their C# names, including the
 * Cyrillic ones in BankData. SenderItem, ReceiverItem and StorageItem have no members, so any JSON
 * fields inside them are dropped on deserialization.
 */
using System;
using System.Collections.Generic;

namespace valvinia.evrono.Models
{
    #region banks
    public class JSONBanks
    {
        /// <summary>
        /// Each result pairs a numeric id and display text with the bank's details.
        /// </summary>
        public List<ResultBanks> results { get; set; }
    }

    public class ResultBanks
    {
        public int id { get; set; }
        public string text { get; set; }
        public BankData data { get; set; }
    }

    public class BankData
    {
        public String тип { get; set; }
        public string ИНН { get; set; }
        public string наименование { get; set; }
    }
    #endregion

    #region service
    public class JSONService
    {
        public SenderItem sender { get; set; }
        public ReceiverItem receiver { get; set; }
        public StorageItem storage { get; set; }
    }

    public class SenderItem
    {
    }

    public class ReceiverItem
    {
    }

    public class StorageItem
    {
    }

    public class JSONServiceReceiver
    {
        public List<ResultReceiver> results { get; set; }
    }
    #endregion


}
