using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Model
{
    /// <summary>
    /// Интерфейс посетителя конфигурации
    /// </summary>
    public interface IVisitor
    {
      /// <summary>
      /// Обработка контейнера
      /// </summary>
      void VisitContainer(DataContainer element);
      /// <summary>
      /// Обработка хранилища
      /// </summary>
      void VisitStorage(DataStorage element);
      /// <summary>
      /// Посетитель подстанции
      /// </summary>
      void VisitSubStation(DataSubStation element);
      /// <summary>
      /// Посетитель уровня напряжения
      /// </summary>
      void VisitVoltageLevel(DataVoltageLevel element);
      /// <summary>
      /// Посетитель присоединения
      /// </summary>
      void VisitBay(DataBay element);
      /// <summary>
      /// Посетитель устройства
      /// </summary>
      void VisitDevice(DataDevice element);
      /// <summary>
      /// Посетитель порта устройства
      /// </summary>
      void VisitDevicePort(DataDevicePort element);
      /// <summary>
      /// Посетитель папки в файловой структуре конфигурации устройства
      /// </summary>
      void VisitFileFolder(DataFileFolder element);
      /// <summary>
      /// Посетитель файла в файловой структуре конфигурации устройства
      /// </summary>
      void VisitFile(DataFile element);
      /// <summary>
      /// Посетитель соединения последовательным каналом
      /// </summary>        
      void VisitSerialConnection(DataSerialConnection element);
      /// <summary>   
      /// Обработка модемного соединения
      /// </summary>        
      void VisitModemConnection(DataModemConnection element);
      /// <summary>
      /// Посетитель соединения по Ethernet
      /// </summary>        
      void VisitEthernetConnection(DataEthernetConnection element);
      /// <summary>     
      /// Обработка параллельного соединения
      /// </summary>        
      void VisitParallelConnection(DataParallelConnection element);
      /// <summary>   
      /// Обработка папки соединений
      /// </summary>        
      void VisitConnectionFolder(DataConnectionFolder element);
      /// <summary>
      /// Обработка пользователя АС
      /// </summary>
      void VisitACUser(ACUser element);
      /// <summary>
      /// Обработка уровней доступа АС
      /// </summary>
      void VisitACDefaultLevel(ACDefaultLevel element);
  }
}
