using System.Collections.ObjectModel;

namespace Studio.Iec61850Bridge.Interface
{
    /// <summary>
    /// Where an IED read from an SCL file stands against the devices of the system model.
    /// </summary>
    public enum SclIedState
    {
        None,
        Melrovex,
        NotExists,
        WasReadFromSystem,
        MatchesInSystem,
        ExistsInModelAndMelrovexIed,
        ExistsInModelAndNotMelrovexIed,
        AlreadyExistsInModelButWithDifferentModel,
        AlreadyExistsInModelOfMelrovexFormat,
        IedWithTheSameNameAlreadyExistsInTheSystem,
        IedWithTheSameNameButDifferentModelNumberAlreadyExistsInTheSystem,
        IsDetailsViewOpened
    }

    /// <summary>
    /// One IED of an SCL file, as the import views and workers show and check it.
    /// </summary>
    public interface ISclIed
    {
        bool IsModelNumberValid(string modelNumber);

        bool IsMelrovexIed { get; }

        string Name { get; }

        string Type { get; }

        string Manufacturer { get; }

        ReadOnlyCollection<string> SupportedModelNumbers { get; }

        ReadOnlyCollection<string> InvalidModelNumbers { get; }

        string ConfigVersion { get; }

        string ModelNumber { get; set; }

        bool IsModelNumberFixed { get; }

        string DeviceType { get; }

        string DeviceModelNumber { get; }

        SclIedState State { get; set; }
    }
}
