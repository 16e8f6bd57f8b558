/*
 * Holds an id, an optional parent message id and a decimal version as public fields.
 */
using GARTARO.Domain.EFRSB.DataMessage.Answer;
using GARTARO.Domain.EFRSB.DataMessage.Request;
using System;
using System.Xml.Serialization;
using Newtonsoft.Json;

namespace App.Dialogs2
{
    public class Totals
    {
        public Guid Id;
        public Guid? EFRSB_ParentMessageId;
        public decimal Version;
    }

}
