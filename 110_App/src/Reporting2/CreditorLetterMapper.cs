using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using AmaCore;
using valvinia.mod;
using valvinia.mod.rsem;
using OBVEVO.Domain.MassReport.CreditorSent;

namespace Reporting2;

/// <summary>
/// Предоставляет методы расширения для типа <see cref="CreditorSentModel"/>.
/// </summary>
internal static class CreditorLetterMapper
{
    /// <summary>
    /// Método de extensão da classe CreditorSentModel que retorna a instância correspondente da classe rsem_На_отправку.
    /// </summary>
    /// <param name="request">Parâmetros para execução da requisição para envio de cartas do RSEM.</param>
    /// <param name="numdog">número do contrato.</param>
    /// <returns>Parâmetros para execução da requisição para envio de cartas do RSEM no formato do serviço.</returns>
    internal static На_отправку ToCreditorSendTask(this CreditorSentModel request, string numdog)
    {
        var letter = new Letter()
        {
            subject = request.Subject,
            body_txt = request.Message,
            from = ToCorrespondent(request.ManagerInfo),
            to = ToCorrespondents(request.Creditors),
            attachments =
            [
                new()
                {
                    // The attachment name gets ".zip" and the entry inside gets ".docx", so a
                    // DocumentName of "Report" gives Report.zip holding Report.docx.
                    filename = $"{request.DocumentName}.zip",
                    content = ZipDocument(request.Document, request.DocumentName)
                }
            ]
        };

        // Throws if the manager or debtor name has fewer than two space-separated parts.
        var managerFullName = SplitFullName(request.ManagerInfo.FullName);
        var debtorFullName = SplitFullName(request.DebtorFullName);

        return new На_отправку()
        {
            тип = "bankruptcy",
            письмо = letter,
            номер_договора = numdog,
            АУ = new АУ()
            {
                фамилия = managerFullName[0],
                имя = managerFullName[1],
                отчество = managerFullName[2],
                ИНН = request.ManagerInfo.INN
            },
            должник = new Должник()
            {
                фамилия = debtorFullName[0],
                имя = debtorFullName[1],
                отчество = debtorFullName[2],
                ИНН = request.DebtorINN
            }
        };
    }

    /// <summary>
    /// Método privado de extensão da classe SentManagerShortInfo que retorna a instância da classe Correspondent.
    /// </summary>
    /// <param name="request">Requisitos da carta.</param>
    /// <returns>Requisitos da carta no formato do serviço.</returns>
    private static Correspondent ToCorrespondent(SentManagerShortInfo request)
    {
        var fullName = SplitFullName(request.FullName);
        var name = TextUtils.FormatNameInitials(fullName[1], fullName[2], fullName[0]);

        return new Correspondent()
        {
            email = request.Email,
            name = name
        };
    }

    /// <summary>
    /// Método privado de extensão da classe SentReportCreditor que retorna a instância da classe Correspondent.
    /// </summary>
    /// <param name="request">Requisitos da carta.</param>
    /// <returns>Requisitos da carta no formato do serviço.</returns>
    private static Correspondent[] ToCorrespondents(List<SentReportCreditor> request)
    {
        // The array is sized from Count before filling, so the list must not change while it is
        // enumerated.
        var correspondents = new Correspondent[request.Count];

        var i = 0;
        foreach (var creditor in request)
        {
            correspondents[i] = new Correspondent()
            {
                email = creditor.Email,
                name = creditor.CreditorName
            };

            i++;
        }

        return correspondents;
    }

    /// <summary>
    /// Archive a file to a zip file in memory.
    /// </summary>
    /// <param name="file">The file to archive.</param>
    /// <param name="fileName">The name of the file that will be archived.</param>
    /// <returns>A <see langword="byte"/> array containing the archived file.</returns>
    private static byte[] ZipDocument(byte[] file, string fileName)
    {
        using var ms = new MemoryStream();
        // leaveOpen is true and the archive is disposed before ToArray, because the zip central
        // directory is only written on dispose.
        using (var archive = new ZipArchive(ms, ZipArchiveMode.Create, true))
        {
            var zipArchiveEntry = archive.CreateEntry(fileName + ".docx", CompressionLevel.Optimal);
            using (var stream = zipArchiveEntry.Open())
            { stream.Write(file, 0, file.Length); }
        }

        return ms.ToArray();
    }

    /// <summary>
    /// Método privado para extrair os dados de um nome completo (lastname, firstname e middlename) da string.
    /// </summary>
    /// <param name="fullname">Nome completo a ser decomposto.</param>
    /// <returns>Array com os campos decompostos.</returns>
    private static string[] SplitFullName(string fullname)
    {
        // Splits on single spaces only: "Ivanov Ivan" gives a null middle name, and four or more
        // parts drop everything after the third. Double spaces give empty parts.
        var splitted = fullname.Trim().Split(' ');
        return [splitted[0], splitted[1], splitted.Length == 3 ? splitted[2] : null];
    }
}
