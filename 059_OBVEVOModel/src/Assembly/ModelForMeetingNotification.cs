/*
 * Bundles what one notification needs: an int template type, the meeting record, the selected
 * participants and signature data.
 */
using System;
using System.Collections.Generic;

namespace OBVEVO.Model.Assembly
{
	public class ModelForMeetingNotification
	{
		public int типШаблона;
		public bool генерироватьПакетно;
		
		/// <summary>
		/// These three slots are typed as Object, so readers must cast them to whatever type the
		/// caller stored.
		/// </summary>
		public System.Object должник;
		public System.Object управляющий;
		public System.Object процедура;

		public ModelMeetingForMeetingNotification собрание;
		public List<ModelMeetingParticipantForMeetingNotification> выбранныеКредиторы;
		public bool наличиеПодписи;
		public string подписьАУ;
	}
}
