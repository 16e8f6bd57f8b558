using System;
using valvinia.mod.bind_gartaro;

// ************ Типы для удалённой службы

namespace valvinia.mod.rsem {
  [Serializable] public class Correspondent { // Отправитель или получатель письма
    public string  email; // адрес
    public string  name ; // имя
  }

  [Serializable] public class Attachment_without_content { // Описание вложенного в письмо файла (без его содержимого)
    public string  filename; // имя файла
  }

  /// <summary>
  /// Deriving from the contentless type lets code that needs only file names accept either kind.
  /// </summary>
  [Serializable] public class Attachment : Attachment_without_content { // Описание вложенного в письмо файла (с его содержимым)
    public byte [] content ; // содержимое
  }

  [Serializable] public class Letter_without_attachment { // Описание письма (без вложенных файлов)
    public Correspondent from; // От кого
    public Correspondent[] to; // Кому
    public string  subject  ; // Тема
    public string  body_html; // html-код тела письма
    public string  body_txt ; // текстовое представление тела письма (чтобы служба могла преобразовать html тела письма в text для подготовки multipart/alternative письма)
    public Letter_without_attachment() {} // Конструктор для Newtonsoft.Json
    /// <summary>
    /// The copy is shallow: from, to and the arrays are shared with the source, so changing a
    /// Correspondent or the to array through one letter changes it in the other.
    /// </summary>
    public Letter_without_attachment(Letter_without_attachment l) { // Конструктор копирования
      from      = l.from     ;
      to        = l.to       ;
      subject   = l.subject  ;
      body_html = l.body_html;
      body_txt  = l.body_txt ;
    }
  }

  [Serializable] public class Letter : Letter_without_attachment { // Описание письма (с файлами вложений)
    public Attachment   [] attachments; // файлы вложений
    public Letter() {} // Конструктор для Newtonsoft.Json
    /// <summary>
    /// attachments are not copied; they stay null until set, because the source type has none.
    /// </summary>
    public Letter(Letter_without_attachment l) : base(l) {} // Конструктор копирования
  }

  /// <summary>
  /// Not marked Serializable, unlike its siblings, so only JSON serialization carries it, not
  /// binary serialization.
  /// </summary>
  public class Letter_without_content : Letter_without_attachment { // Описание письма (файлы вложений без содержимого)
    public Attachment_without_content [] attachments; // файлы вложений
    public Letter_without_content() {} // Конструктор для Newtonsoft.Json
    /// <summary>
    /// attachments start null here too; the caller fills in file names without content.
    /// </summary>
    public Letter_without_content(Letter_without_attachment l) : base(l) {} // Конструктор копирования
  }

  [Serializable] public class Задание_на_отправку_email_without_letter { // без вложенных файлов
    public string   номер_договора; // номер договора с АУ
    public АУ       АУ; // данные об АУ
    public Должник  должник; // данные о должнике
    public string   тип; // Тип письма -- только текст дела (ФАБС) или документы АУ и текст дела (ФАУ)
    public Задание_на_отправку_email_without_letter() {} // Конструктор для Newtonsoft.Json
    /// <summary>
    /// Shallow copy: АУ and должник stay shared with the source task.
    /// </summary>
    public Задание_на_отправку_email_without_letter(Задание_на_отправку_email_without_letter l) { // Конструктор копирования
      номер_договора = l.номер_договора;
      АУ = l.АУ;
      должник = l.должник;
      тип = l.тип;
    }
  }

  /// <summary>
  /// Same task with file names but no file bytes, for cases where the content should not be
  /// carried; it lacks Serializable like Letter_without_content.
  /// </summary>
  public class Задание_без_содержимого : Задание_на_отправку_email_without_letter {
    public Letter_without_content письмо; // содержимое письма
    public Задание_без_содержимого() {} // Конструктор для Newtonsoft.Json
    public Задание_без_содержимого(Задание_на_отправку_email_without_letter l) : base(l) {} // Конструктор копирования
  }

  [Serializable] public class На_отправку : Задание_на_отправку_email_without_letter {
    public Letter   письмо; // содержимое письма
    public На_отправку() {} // Конструктор для Newtonsoft.Json
    public На_отправку(Задание_на_отправку_email_without_letter l) : base(l) {} // Конструктор копирования
  }

  [Serializable] public class Response {
    public bool     ok; // Если задание отправлено На_отправку, то true, в противном случае -- false. На ok = false ищи причины в поле message
    public string   message; // Комментарий службы
    public Response() {} // Конструктор для Newtonsoft.Json
  }

  [Serializable] public class На_заказ : Response {
    public string   id_Email_Message; // Идентификатор задания на отправку в БД службы
    public На_заказ() {} // Конструктор для Newtonsoft.Json
  }

  [Serializable] public class Отправлено { // Сведения об отправке письма
    public bool     успешно; // false, если произошли ошибки при отправке
    public string   время; // Информация о времени отправки: задание заказано; задание отправлено; ошибка отправки; ...
    public string   Message_ID; // Message-ID письма, отправленного SMTP-сервером
    public Отправлено() {} // Конструктор для Newtonsoft.Json
  }

  /// <summary>
  /// Inherits ok and message, so a failed status query and an unsent letter are told apart by ok
  /// versus отправлено.
  /// </summary>
  [Serializable] public class Об_отправке : Response {
    public Отправлено отправлено; // Если заказанная на отправку email-а отправка выполнялась, сведения об это здесь
    public Об_отправке() {} // Конструктор для Newtonsoft.Json
  }

  public interface IEmailer {
    На_заказ   Заказать_отправку(На_отправку заказ); // Заказ на отправку email-а
    /// <summary>
    /// The argument is the id_Email_Message returned by Заказать_отправку.
    /// </summary>
    Об_отправке Проверить_отправку(string id_Email_Message); // Проверка того, отправил ли сервер письмо, заказанное в запросе Заказать_отправку
  }

  public interface IModule : IEmailer {
    IМетоды связь_с_LORDATEC { get; set; }
  }
}
