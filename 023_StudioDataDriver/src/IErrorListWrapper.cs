namespace Studio.Data.Driver
{
    /// <summary>
    /// An interface that describes Directly Accessible Wrapper to the Error List
    /// </summary>
    public interface IErrorListWrapper
    {
        #region Methods

        /// <summary>
        /// This method will initialize the required Error List Columns in the error list before
        /// they can be filled. It will clear the Error List.
        /// </summary>
        void InitErrorList();

        /// <summary>
        /// This method will fill the Date/Time, Validity, Error Code and Comments in that order.
        /// </summary>
        void FillErrorList();
    
        #endregion Methods
    }
}
