using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;

namespace GALRIRIX.PrintEnvelope
{	
	/// <summary>
	/// Printer metrics: paper sizes, printable area and text measurement. PaperSizes is untyped, so
	/// callers cast its items.
	/// </summary>
	public interface IPrinterParams
	{	
		//Установка формата для печати					
		bool IsRealPrinter{get;}
		IEnumerable PaperSizes{get;}
		PaperSize PaperSize{get;}		
		RectangleF PrintableArea{get;}
		SizeF MeasureString(string text, Font font);
		float GetHeight(Font font);
	}
	
	/// <summary>
	/// Drawing target with Graphics-like calls. Transforms build on each other, so their order
	/// matters. Pass the object from SaveGraphicState back to RestoreGraphicState unchanged.
	/// </summary>
	public interface IPrinterOutput
	{	
		void TranslateTransform(float dx, float dy);	//! перемещает начало координат текущей СК на ( dx, dy )
		void ScaleTransform(float sx, float sy);		//! меняет масштаб по горизонтали на sx, а по вертикали на sy
		void RotateTransform(float angle);				//! поворачивает текущую СК вокруг начала координат на угол angle (в градусах). Каждый раз вращает относительно текущего положения осей.
		void RotateTransformNotAppend(float angle);		//! поворачивает текущую СК вокруг начала координат на угол angle (в градусах)        
        void ResetTransform();							//! устанавливает СК в положение по умолчанию
        object SaveGraphicState();
        void RestoreGraphicState(object state);				
        //методы рисования
		void DrawLine(Pen pen, float x1, float y1, float x2, float y2);
		void DrawLine(Pen pen, PointF pt1, PointF pt2);		
		void DrawString(string s, Font font, Brush brush, float x, float y, StringFormat format);
		void DrawString(string s, Font font, Brush brush, RectangleF layoutRectangle, StringFormat format);        
        void DrawRectangle(Pen pen, float x, float y, float width, float height);
        void FillEllipse(Brush pen, float x, float y, float width, float height);     
        void FillRectangle(Brush pen, float x, float y, float width, float height);         
       
		Point RenderingOrigin{set;}
		Region Clip{get;set;}
		void ResetClip();//индикатор отсутсвия клипинга (сбрасывает клип).
		
        void Echo(String txt);//! вывод текста, сначала вставляет пробелы чтобы строка выглядела красиво		
        	
		//draw image
		void DrawImage(Image image, float x, float y , float width, float Height, bool Clarified );

        //draw poligon
        void DrawPolygon(System.Drawing.Pen pen, System.Drawing.PointF[] points);

    }
	
	/// <summary>
	/// None is last, so it has the value 3.
	/// </summary>
	public enum AlignMode {Left,Middle,Right,None}
	
	public interface ILetterFields
	{
		double Weight{get;set;}
		double Price{get; set;}
		double FeeForShipping{get;set;}
		double AmountOfCOD{get;set;}
		string SpecialNote{get;set;}
	}
	
    /// <summary>
    /// Values are given explicitly, so reordering the members does not change them.
    /// </summary>
    public enum TypeData
    {
        To = 0,
        From = 1
    }

    /// <summary>
    /// Values are given explicitly, so reordering the members does not change them.
    /// </summary>
    public enum TypeField
    {
        Name = 0,
        Address = 1,
        Index = 2
    }

	
	public interface IPostLetterFields : ILetterFields
	{		
		string PostalNumber{get;set;}
	}

	public interface IStandartBlanksSpecification
	{
		int FirstCustomBlankIndex{get;}
		IList StandardBlankSpecs{get;}
		IList StandardEnvelopeBlankSpecs{get;}
		IList StandardNotifyBlankSpecs{get;}
		bool SetCurrentEnvelopeByName(string name);
		bool SetCurrentNotifyByName(string name);
		bool ValidEnvelopeName(string name);
		bool ValidNotifyName(string name);
	}
	
	/// <summary>
	/// X is the width and Y the height. Titles can only be set.
	/// </summary>
	public interface IUCSize
	{
		string Title { set; }
		string TitleX { set; }
		string TitleY { set; }
		float X { get; set; }
		float Y { get; set; }
	}
	
}
