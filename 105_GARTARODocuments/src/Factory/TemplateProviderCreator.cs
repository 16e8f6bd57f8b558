using GARTARO.Documents.Core;

namespace GARTARO.Documents.Factory
{
  /// <summary>
  /// Для построения как файловой структуры, так и различных конфигов.
  /// </summary>
  /// <typeparam name="TCondition">Тип страция для отслеживания 
  /// по какому типу создается конфиг</typeparam>
  public abstract class TemplateProviderCreator<TCondition>
  {
    /// <param name="packetRequestFolder">Папка, в котороый записаны общие ресурсы для любвого запроса.
    /// Это - функции, заголовки, стили, разрывы листа etc.</param>
    public abstract IPacketRequestProvider<TCondition> CreateTemplateProvider(string templateDirectoryPath,
      string packetRequestFolder = "packetRequest");
  }
}
