/*
 * Declares two enums for envelope printing: envelope and form sizes, and mailing configuration
 * kinds with codes and Russian descriptions.
 */
using System.Drawing.Printing;
using OBVEVO.Common.CS.DataMap; // Для атрибутов

namespace GALRIRIX.PrintEnvelope
{	
	/// <summary>
	/// EnvelopeNone is -1, and the other members are numbered 0 through 12 in declaration order,
	/// with End last.
	/// </summary>
	public enum EnvelopeSize
    {
        EnvelopeNone = -1,
        EnvelopeC6 = 0,
        EnvelopeE65 = 1,
        EnvelopeC5 = 2,
        EnvelopeC4 = 3,
        EnvelopeB4 = 4,
        FormJaF7p = 5,
        Form119 = 6,
        Form119_new = 7,
        Form119_ua = 8,
        Form119_Kamch = 9,
        Form119_Irkutsk = 10,
        CustomBlank = 11,
        End = 12
    }

	/// <summary>
	/// None is set to -1, so Letter gets 0 and each later member one more; every member carries a
	/// CodeAndDescription attribute.
	/// </summary>
	public enum ConfigurationUnbound
	{
        [CodeAndDescription("None", "Не выбран")]
        None = -1,         
		[CodeAndDescription("Letter","Письмо")]
		Letter,
		[CodeAndDescription("ParcelPost","Бандероль")]
		ParcelPost,
		[CodeAndDescription("Parcel","Посылка")]
		Parcel,
		[CodeAndDescription("SendingClassOne","Отправления 1 класса")]
		SendingClassOne,
		[CodeAndDescription("Order","Заказное")]
		Order,
		[CodeAndDescription("OrderNotification","Заказное с уведомлением")]
		OrderNotification,
		[CodeAndDescription("InsuredItems","С объявленной ценностью")]
		InsuredItems,
		[CodeAndDescription("Usual","Обыкновенное")]
		Usual
	}
}
