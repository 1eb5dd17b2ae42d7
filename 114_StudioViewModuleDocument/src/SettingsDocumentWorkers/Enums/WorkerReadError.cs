using System;

namespace Studio.View.Module.Document.SettingsDocumentWorkers.Enums
{
    /// <summary>
    /// Errores cuando se esta leyendo los datos desde el IED
    /// </summary>
    [Flags]
    public enum WorkerReadError
    {
        None,
        UnableToFindMatchingDataModel = 0x01,


        /// <summary>
        /// Values are distinct bits, so several errors can be combined with a bitwise OR and tested
        /// with HasFlag; None is zero and HasFlag(None) is always true.
        /// </summary>
        OperationFail = 0x0010,
        OperatonNotSupported = 0x0100,
        FileNotExists = 0x1000,
        OutOfMemory = 0x10000,
        GeneralError = 0x100000,
        // The read was cancelled (the Courier settings file reports it with code 10)
        OperationAborted = 0x1000000,
        // The IEC 103 settings file reports with code -503 that the transmission threshold was hit
        TransmissionTresholdHit = 0x10000000,
        // Names the protocol modules use for the same errors
        NoError = None,
        GenericError = GeneralError,
        FileNotFound = FileNotExists,
        LocalDatamodelError = UnableToFindMatchingDataModel
    }
}
