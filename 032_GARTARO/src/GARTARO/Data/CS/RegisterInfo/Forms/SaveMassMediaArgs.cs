/*
 * Event data that OkForm hands to OnSaveMassMedia subscribers: the edited publication model,
 * whether to continue to the next item, and the current article list.
 */
using GARTARO.Data.CS.RegisterInfo.Models;
using GARTARO.Data.CS.RegisterInfo.Models.kommersant;
using System;
using System.Collections.Generic;

namespace GARTARO.Data.CS.RegisterInfo.Forms
{
	public class SaveMassMediaArgs : EventArgs
	{
		public MassMediaPublicationModel model { get; set; }

		public bool isContinue { get; set; }

		public List<RegisterKommersantModel> list;

		public SaveMassMediaArgs(MassMediaPublicationModel model, bool isContinue, List<RegisterKommersantModel> list)
		{
			// Задание значений полей.
			this.model = model;
			this.isContinue = isContinue;
			this.list = list;
		}
	}
}
