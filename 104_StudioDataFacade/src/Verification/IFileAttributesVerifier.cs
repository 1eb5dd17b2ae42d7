namespace Studio.Data.Facade.Verification
{
    /// <summary>
    /// Interfață menită să ofere informațiile de care au nevoie lucrătorii care lucreza direct cu fișierele
    /// pentru a verifica anumite caracteristici ale acestora.
    /// </summary>
    public interface IFileAttributesVerifier
    {
        /// <summary>
        /// Runs the check on one file; the result is delivered through OnVerified rather than a
        /// return value.
        /// </summary>
        void Verify(string filename);
        event System.EventHandler OnVerifying;
        event System.EventHandler<VerificationEventArgs> OnVerified;
    }
}
