using System;
using System.Collections.Generic;
using System.IO;
using valvinia.evrono.Classes;
using valvinia.mod.evrono;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>
    /// The evrono module's run over the exchange folder: a letter package from a bank is matched to
    /// the host's procedure by practitioner INN, debtor INN and case number, its files go to the
    /// procedure's incoming folder and the host registers the incoming mail; a package with no
    /// cover letter goes to the error folder.
    /// </summary>
    public class EvronoExchangeFolderTests : IDisposable
    {
        readonly string m_root = Path.Combine(Path.GetTempPath(), "evrono_" + Guid.NewGuid().ToString("N"));

        public void Dispose() { Directory.Delete(m_root, true); }

        string Package(string name, string file, string text)
        {
            var dir = Path.Combine(m_root, "abi_to", name);
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, file), text);
            return dir;
        }

        [Fact]
        public void Bank_letter_lands_in_its_procedure_and_a_package_without_cover_letter_in_errors()
        {
            var host = new EvronoHost { Root = m_root, InBox = Path.Combine(m_root, "procedure", "Входящие") };
            var process = new EVRONOFileProcess(host);
            Package("letter1", "coverletter.xml", @"<?xml version=""1.0"" encoding=""utf-8""?>
<сопроводительное_письмо>
  <отправитель тип=""банк"" ИНН=""4401116480"" наименование=""ПАО Банк"" дата=""01.02.2024""/>
  <получатель тип=""АУ"" ИНН=""770000000001"" фамилия=""Петров"" имя=""Пётр"" отчество=""Петрович"" replyid=""""/>
  <должник тип=""ФЛ"" ИНН=""500100732259"" фамилия=""Иванов""/>
  <процедура номер_дела=""А40-1/2024"" номер_сообщения_в_ефрсб=""123""/>
  <формализованное_содержимое форма=""ответ""/>
</сопроводительное_письмо>");
            File.WriteAllText(Path.Combine(m_root, "abi_to", "letter1", "Ответ.pdf"), "pdf");
            Package("junk", "readme.txt", "no cover letter");

            var lines = new List<string>();
            process.MessageAdded = lines.Add;
            var messages = process.StartProcess();

            Assert.Equal(messages, lines);
            Assert.Contains("msg:Загружено файлов: 1 из 2", messages);
            var mail = Assert.Single(host.Mail);
            Assert.Equal("ПАО Банк", mail.Sender);
            Assert.True(File.Exists(Path.Combine(host.InBox, mail.Id.ToString(), "Ответ.pdf")));
            Assert.True(Directory.Exists(Path.Combine(m_root, "abi_dn", "letter1")));
            Assert.True(Directory.Exists(Path.Combine(m_root, "abi_err", "junk")));
            Assert.False(EVRONOFileProcess.IsRunning);
        }
    }

    /// <summary>The host side as far as the exchange-folder run reaches it.</summary>
    class EvronoHost : MarshalByRefObject, IMethod
    {
        public string Root, InBox;
        public readonly List<(Guid Id, string Sender)> Mail = new List<(Guid, string)>();
        public string GetFileStorage() => Root;
        public List<EVRONOManagerProcedure> ПоискПроцедуры(string ManagerINN, string DebtorINN, string Procedure)
        {
            return ManagerINN == "770000000001" && DebtorINN == "500100732259" && Procedure == "А40-1/2024"
                ? new List<EVRONOManagerProcedure> { new EVRONOManagerProcedure { manproc_id = Guid.NewGuid(), FileStorageInBox = InBox, Name = "Иванов", ProcedureShortName = "РИ" } }
                : new List<EVRONOManagerProcedure>();
        }
        public Guid ДобавитьВходящуюПочту(Guid mailId, Guid manproc_id, string Sender, string SenderDate, string Notes, string ReplyId)
        {
            Mail.Add((mailId, Sender));
            return mailId;
        }
        public Dictionary<string, string> AppSettings => new Dictionary<string, string>();
        public void Сохранение_полученых_данных(string data) { }
        public void ДобавитьИсходящуюПочту(string guid, string name) => throw new NotSupportedException();
        public void ОбновитьИсходящуюПочту(string guid, string error) => throw new NotSupportedException();
        public void ОтметитьУведомление(string guid, string text, int responseWaitingDays) => throw new NotSupportedException();
        public EVRONOManager Управляющий() => throw new NotSupportedException();
        public EVRONODebtor Должник() => throw new NotSupportedException();
        public bool ЕстьВходящаяПочта(Guid mailId) => false;
        public bool ЕстьИсходящаяПочта(string guid) => false;
        public string ИсходящаяПочтаКаталог() => throw new NotSupportedException();
        public string ПолучитьАдресДляКорреспонденции() => throw new NotSupportedException();
        public string ПолучитьТипПроцедуры() => throw new NotSupportedException();
        public List<EVRONOBank> ПолучитьБанки() => new List<EVRONOBank>();
        public void ОтправитьСтатистику(string debtorInn, string debtorOgrn, string debtorSnils, string markName) { }
        public void Dispose() { }
    }
}
