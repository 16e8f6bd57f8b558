/*
 * Options for generating notifications: four public flags and a list of selected participant
 * records, the same list type ModelForMeetingNotification holds.
 */
using System.Collections.Generic;

namespace OBVEVO.Model.Assembly
{
	public class ModelForGenerateNotification
	{
		public bool сохранятьВФХ;
		public bool генерироватьПакетно;
		public bool добавитьПодписьАУ;
		public bool добавитьВДелопроизводство;
		public List<ModelMeetingParticipantForMeetingNotification> выбранныеКредиторы;
	}
}
