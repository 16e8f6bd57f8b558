using System.IO;
using AmaCore;
using qualavik.obledor.seed;
using OBVEVO.Domain.Mails;

namespace Reporting2;

/// <summary>
/// Предоставляет методы расширения процедуры.
/// </summary>
internal static class LetterModelExtensions
{
    private const string doDefault = "в BRILEVAN открыть счета";

    /// <summary>
    /// Order sets the priority: account e-mail first, then the procedure e-mail, then the manager's
    /// own e-mail even if it is empty.
    /// </summary>
    private static string FirstNonEmpty(string uCEmail, string bnkEmail, string auEmail)
    {
        if (!string.IsNullOrEmpty(uCEmail)) return uCEmail;
        if (!string.IsNullOrEmpty(bnkEmail)) return bnkEmail;
        return auEmail;
    }

    /// <summary>
    /// Método de extensão da classe РеквизитыПроцедуры que retorna a instância da letter model.
    /// </summary>
    /// <param name="requisites">Данные по процедуре.</param>
    /// <returns>Dados da процедуру no formato ECM.</returns>
    internal static EmailLetterModel ToEmailLetterModel(this РеквизитыПроцедуры requisites)
    {
        // The account e-mail counts only when the account exists, and the procedure e-mail only
        // when its flag is true; otherwise each passes an empty string and is skipped.
        var email = FirstNonEmpty(
            requisites.РеквизитыАУ.УчетныеДанныеЕЛК?.ЕстьЛК == true ? requisites.РеквизитыАУ.УчетныеДанныеЕЛК?.Email : string.Empty,
            requisites.ИспользоватьEmailПроцедуры == true ? requisites.Email : string.Empty,
            requisites.РеквизитыАУ.Email);

        var letter = new EmailLetterModel()
        {
            Manager = new()
            {
                LastName = requisites.РеквизитыАУ.Фамилия,
                FirstName = requisites.РеквизитыАУ.Имя,
                MiddleName = requisites.РеквизитыАУ.Отчество,
                INN = requisites.РеквизитыАУ.ИНН
            },
            Debtor = new()
            {
                LastName = requisites.РеквизитыДолжника.Фамилия,
                FirstName = requisites.РеквизитыДолжника.Имя,
                MiddleName = requisites.РеквизитыДолжника.Отчество,
                INN = requisites.РеквизитыДолжника.ИНН
            },
            Type = doDefault,
            From = new()
            {
                Name = TextUtils.FormatNameInitials(requisites.РеквизитыАУ.Имя, requisites.РеквизитыАУ.Отчество, requisites.РеквизитыАУ.Фамилия),
                Email = email
            },
            Subject = string.Empty,
            BodyText = string.Empty
        };

        return letter;
    }

    /// <summary>
    /// Adiciona um arquivo de anexo à mensagem.
    /// </summary>
    /// <param name="letter">Email que o anexo será adicionado.</param>
    /// <param name="filePath">Caminho do arquivo a ser anexado.</param>
    /// <returns>Retorna a mensagem com o anexo.</returns>
    internal static EmailLetterModel AttachFile(this EmailLetterModel letter, string filePath)
    {
        // Creates the list on first use, so repeated calls add to the same list. Reads the whole
        // file into memory and throws if it cannot be read.
        letter.Attachments ??= [];
        var attachment = new EmailAttachment()
        {
            FileName = Path.GetFileName(filePath),
            Content = File.ReadAllBytes(filePath)
        };
        letter.Attachments.Add(attachment);

        return letter;
    }

    /// <summary>
    /// Cria o assunto da mensagem.
    /// </summary>
    /// <param name="letter">Email que será alterado o assunto.</param>
    /// <param name="refDocs">Parte do email usada no assunto.</param>
    /// <returns>Retorna o email com o assunto alterado.</returns>
    internal static EmailLetterModel SetSubjectParts(this EmailLetterModel letter, string[] refDocs)
    {
        // Multiple references are joined with a comma and space after the fixed prefix.
        letter.Subject = "Сообщение по делу, рег.номер " + string.Join(", ", refDocs);
        return letter;
    }

    /// <summary>
    /// Preenche o texto da mensagem.
    /// </summary>
    /// <param name="letter">Email que será alterado o texto.</param>
    /// <returns>Retorna o email com o texto alterado.</returns>
    internal static EmailLetterModel SetBodyText(this EmailLetterModel letter)
    {
        letter.BodyText =
            "Уважаемые кредиторы!" + System.Environment.NewLine + System.Environment.NewLine +
            "Настоящим Определением Арбитражного суда Московской области от 01 октября 2024 года по делу № а41-70103/24 утверждён арбитражный управляющий Иван Петрович ИВАНОВ." + System.Environment.NewLine + System.Environment.NewLine +
            "На основании вышеуказанного определения Вы вправе направлять в Арбитражный суд Московской области и в мой адрес: Moscow, Primernaya ul., d.1, 101000 Russia, заявления, уведомления и иную корреспонденцию, связанную с процедурой банкротства Петра Сидорова." + System.Environment.NewLine + System.Environment.NewLine +
            "Приглашаю Вас принять участие в собрании кредиторов, посвященном итогам реализации имущества должника, которое состоится 10 октября 2024 года в 11 час. 00 мин. по адресу: 101000, Москва, ул. Примерная, д.1." + System.Environment.NewLine + System.Environment.NewLine +
            "Повестка собрания:" + System.Environment.NewLine + System.Environment.NewLine +
            "1. Об избрании председательствующего на собрании кредиторов.";
        return letter;
    }
}
