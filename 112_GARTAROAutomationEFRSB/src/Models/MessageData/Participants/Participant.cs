/*
 * Holds every identifying field any creditor kind may carry. Each instance fills only the elements
 * present in its XML; the rest stay null.
 */
using System;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Participants
{
    public class Participant
    {       
        public string Type { get; set; }

        public string Name { get; set; }

        public string Ogrn { get; set; }

        public string Inn { get; set; }

        public string Ogrnip { get; set; }

        public Fio Fio { get; set; }

        public string Snils { get; set; }

        public Country Country { get; set; }

        public string Identifier { get; set; }

        public string Regnum { get; set; }

        public string AnalogueInn { get; set; }
    }
}
