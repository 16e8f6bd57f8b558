using System;
using System.Drawing.Printing;

namespace GALRIRIX.PrintEnvelope
{

	/// <summary>
	/// Метрики конверта
	/// </summary>
	public class EnvelopeMetrics:ICloneable
	{
		/// <summary>
		/// Инициализация метрик по вертикали
		/// </summary>
		/// <param name="H">ширина конверта</param>
		/// <param name="h1">0.5 см</param>
		/// <param name="h2">3 см</param>
		/// <param name="h_2">h2 - полсантиметра</param>
		/// <param name="h3">4 см</param>
		/// <param name="h4">1.2 см</param>
		/// <param name="n">5.6 см</param>
		/// <param name="h5">0.7 см</param>
		/// <param name="h_5">h5 - полсантиметра</param>
		/// <param name="delta_g"> смещение вертикальных координат поля печати на бланке</param>
		public void InitH(float H, 
			float h1, float h2, float h_2, float h3, float h4, float n, 
			float h5, float h_5,
			float delta_g)
		{
			// delta_g is stored as delta_h.
			this.H = H;
			this.h1 = h1;
			this.h2 = h2;
			this.h_2 = h_2;
			this.h3 = h3;
			this.h4 = h4;
			this.n = n;
			this.h5 = h5;
			this.h_5 = h_5;
			this.delta_h = delta_g;
		}

		/// <summary>
		/// Инициализация метрик по горизонтали
		/// </summary>
		/// <param name="L">высота конверта</param>
		/// <param name="l1">0.5 см</param>
		/// <param name="l2">0.8 см</param>
		/// <param name="l3">11.7 cм</param>
		/// <param name="l4">12,0 cм</param>
		/// <param name="l5">7,0 cм</param>
		/// <param name="l6">7.5 см</param>
		/// <param name="l7">7.9 см</param>
		/// <param name="l8">10 см</param>
		/// <param name="delta_l"> смещение горизонтальных координат поля печати на бланке</param>
		public void InitL(
			float L, 
			float l1, float l2, float l3, float l4, float l5, float l6,
			float l7, float l8,
			float delta_l)
		{
			this.L = L;
			this.l1 = l1;
			this.l2 = l2;
			this.l3 = l3;
			this.l4 = l4;
			this.l5 = l5;
			this.l6 = l6;
			this.l7 = l7;
			this.l8 = l8;
			this.delta_l = delta_l;
		}

		/// <summary>
		/// Инициализация шрифтовых параметров
		/// </summary>
		/// <param name="f1">Первый шрифт</param>
		/// <param name="f2">второй шрифт</param>
		/// <param name="f3">третий шрифт</param>
		public void InitPositionFonts(float f1, float f2, float f3)
		{
			PositionsFont0 = f1;
			PositionsFont1 = f2;
			PositionsFont2 = f3;
		}

		#region Properties
		/// <summary>
		/// Доступ к метрикам
		/// </summary>
		public float LogoAreaX
		{
			// The logo area starts l2 to the left of the origin, so its X is negative.
			get{return -l2;}
		}
		/// <summary>
		/// Доступ к метрикам
		/// </summary>
		public float LogoAreaY
		{
			// These derived areas assume h2 > h4 + 5 and l2 + l3 > l6; otherwise height or width
			// comes out zero or negative.
			get{return h4-h2 + 1;}
		}
		/// <summary>
		/// Доступ к метрикам
		/// </summary>
		public float LogoAreaWidth
		{
			get{return l2+l3-l6;}
		}
		/// <summary>
		/// Доступ к метрикам
		/// </summary>
		public float LogoAreaHeight
		{
			get{return h2-h4-5;}
		}
		#endregion

		#region Entropie
		/// <summary>
		/// Ширина и высота конверта
		/// </summary>
		public float H;
		/// <summary>
		/// Высота конверта
		/// </summary>
		public float L;

		/// <summary>
		/// Вертикальные метрики конверта
		/// </summary>
		public float h1, h2, h_2, h3, h4, n;
		/// <summary>
		/// Вертикальные метрики области логотипа и штрих-кода
		/// </summary>
		public float h5, h_5, delta_h;
		/// <summary>
		/// Горизонтальные метрики конверта
		/// </summary>
		public float l1, l2, l3, l4, l5, l6, l7, l8, delta_l;

		/// <summary>
		/// Позиции шрифтов
		/// </summary>
		public float PositionsFont0, PositionsFont1, PositionsFont2;

		/// <summary>
		/// Размер шрифта текста заметки
		/// </summary>
		public float SizeFontGALRIRIXText;


		/// <summary>
		/// Размер конверта
		/// </summary>
		public PaperSize PaperSize;

		/// <summary>
		/// Размер конверта А 
		/// </summary>
		public PaperSize PaperSizeA;
		#endregion

		/// <summary>
		/// Перечисление возможных размеров конвертов
		/// </summary>
		public EnvelopeSize envelope;

		/// <summary>
		/// Имя для файла конверта
		/// </summary>
		public string EnvelopeName
		{
			get {
				switch(envelope)
				{
					// EnvelopeE65 is named "DL"; sizes not listed here give an empty name.
					case EnvelopeSize.EnvelopeC6: return "C6";
					case EnvelopeSize.EnvelopeE65: return "DL";
					case EnvelopeSize.EnvelopeC5: return "C5";
					case EnvelopeSize.EnvelopeC4: return "C4";
					case EnvelopeSize.EnvelopeB4: return "B4";
				}
				return "";
			}		
		}

        public bool IsForm119()
        {
            return IsForm119(envelope);
        }

        public bool IsLetter()
        {
            // With a custom blank selected (CurrentIndex >= 0), the blank's own letter flag
            // decides; otherwise the envelope size does.
            return (EnvelopeSize.EnvelopeB4 == envelope
                || EnvelopeSize.EnvelopeC4 == envelope
                || EnvelopeSize.EnvelopeC5 == envelope
                || EnvelopeSize.EnvelopeC6 == envelope
                || EnvelopeSize.EnvelopeE65 == envelope
                || EnvelopeSize.EnvelopeNone == envelope)
                   && CustomBlank.Manager.Instance.CurrentIndex < 0
                || CustomBlank.Manager.Instance.CurrentIndex >= 0 
                   && CustomBlank.Manager.Instance.CurrentIsLetter;
        }

        public static bool IsForm119(EnvelopeSize envelope)
        {

            return EnvelopeSize.Form119 == envelope
                || EnvelopeSize.Form119_new == envelope
                || EnvelopeSize.Form119_ua == envelope
                || EnvelopeSize.Form119_Kamch == envelope
                || EnvelopeSize.Form119_Irkutsk == envelope;
        }

        #region Глюк: новый бланк: при печати против часовой стрелки вадает 2 лист
        public static bool HasSecondPage(EnvelopeSize envelope)
        {
            // A selected custom blank with exactly two pages also counts as two-sided.
            if( IsForm119(envelope) 
                || CustomBlank.Manager.Instance.CurrentIndex >= 0 
                   && CustomBlank.Manager.Instance.CurrentBlank.Pages.Count == 2)
            {
                return true;
            }
            return false;
        }
        #endregion


        #region ICloneable Members

        public object Clone()
        {
            EnvelopeMetrics et = new EnvelopeMetrics();
            // The clone also copies envelope.
            et.envelope = envelope;
            et.InitH(H, h1, h2, h_2, h3, h4, n, h5, h_5, delta_h);
            et.InitL(L, l1, l2, l3, l4, l5,l6, l7, l8, delta_l);
            et.InitPositionFonts(PositionsFont0, PositionsFont1, PositionsFont2);
            et.SizeFontGALRIRIXText = SizeFontGALRIRIXText;
            et.PaperSize = PaperSize;
            et.PaperSizeA = PaperSizeA;
            return et;
        }

        #endregion
    }
}
