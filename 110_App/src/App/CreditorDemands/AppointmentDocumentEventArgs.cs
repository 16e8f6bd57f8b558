/*
 * Event payload that pairs an Appointment with a DocumentRecord. Both are stored exactly as passed
 * in and can be reassigned later.
 */
using System;
using GARTARO.Domain;

namespace App.CreditorDemands
{
	public class AppointmentDocumentEventArgs : EventArgs
	{
		public Appointment Appointment { get; set; }

		public DocumentRecord Document { get; set; }

		public AppointmentDocumentEventArgs(Appointment appointment, DocumentRecord document)
		{
			Appointment = appointment;
			Document = document;
		}
	}
}
