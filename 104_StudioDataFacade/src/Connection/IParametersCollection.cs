namespace Studio.Data.Facade.Connection
{
	/// <summary>
    /// Interface IParammetersCollection. It is implemented by managed classes who have to
    /// create a collection of parameters.
	/// </summary>
    internal interface IParametersCollection
    {
        #region Methods

        /// <summary>
        /// Build parameters collection
        /// </summary>
        /// <returns>Parameters collection.</returns>
        ParameterCollection GetParametersCollection();

        /// <summary>
        /// Contruct the possible values of a given parameter.
        /// </summary>
        /// <param name="paramId">ID of the parameter.</param>
        /// <returns>Possible values of the given parameter.</returns>
        string[] GetParameterValuesCollection(int paramId);

        /// <summary>
        /// Search and returns the index of a parameter value.
        /// </summary>
        /// <param name="paramId">ID of the parameter.</param>
        /// <returns>Parameter index if found; otherwise -1.</returns>
        int GetParameterValueIndex(int paramId);

        /// <summary>
        /// Set a parameter value by its index.
        /// </summary>
        /// <param name="paramId">ID of the parameter.</param>
        /// <param name="valueIndex">Index of the parameter value.</param>
        /// <returns>True if paramter value is changed; otherwise false.</returns>
        bool SetParameterValueByIndex(int paramId, int valueIndex);

        /// <summary>
        /// Get the value of a parameter.
        /// </summary>
        /// <param name="paramId">ID of the parameter.</param>
        /// <returns>Parameter value.</returns>
        string GetParameterStrValue(int paramId);

        /// <summary>
        /// Check if a parameter is editable and avoid the error message pop-up box if the id does not exists
        /// </summary>
        /// <param name="paramId">ID of the parameter.</param>
        /// <returns>True if the parameter is editable and exists; otherwise false.</returns>
        bool IsParameterEditable(int paramId);

        /// <summary>
        /// Check parameter type
        /// </summary>
        /// <param name="paramId">ID of the parameter.</param>
        /// <returns>Parameter type.</returns>
        int GetParameterType(int paramId);

        /// <summary>
        /// Get min and max limit of integer based parameter.
        /// </summary>
        /// <param name="paramId">ID of the parameter.</param>
        /// <param name="min">Parameter min limit.</param>
        /// <param name="max">Parameter max limit.</param>
        /// <returns>True if valid min/max parameters; otherwise false.</returns>
        bool GetNumberParameterLimits(int paramId, out int min, out int max);

        /// <summary>
        /// Gets the value of a parameter.
        /// </summary>
        /// <param name="paramId">ID of the parameter.</param>
        /// <returns>Parameter value.</returns>
        int GetNumberParameterValue(int paramId);

        /// <summary>
        /// Set the value of a parameter.
        /// </summary>
        /// <param name="paramId">ID of the parameter.</param>
        /// <param name="value">Value to be set.</param>
        /// <returns>True if paramter value is set; otherwise false.</returns>
        bool SetNumberParameterValue(int paramId, int value);

        #endregion
    }
}
