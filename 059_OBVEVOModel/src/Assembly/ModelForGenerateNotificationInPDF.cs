/*
 * Public fields for PDF notification output: one path string and four flags, with no defaults or
 * validation.
 */
namespace OBVEVO.Model.Assembly
{
	public class ModelForGenerateNotificationInPDF
	{
		public string путьДоФХ;
		public bool добавитьПодписьАУ;
		public bool открытьПапкуПослеСохранения;
		public bool генерироватьПакетно;
		public bool добавитьВДелопроизводство;
	}
}
