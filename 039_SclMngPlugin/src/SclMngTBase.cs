using SclMng.Core;

namespace SclMng.Plugin
{
    /// <summary>
    /// SclMng transformation update plugin. 
    /// Root class for transformation update plugin. Derived classes shall override the virtual methods
    /// </summary>
    /// <seealso cref="ITransformationUpdatePlugin" />
    public abstract class SclMngTBase :  ITransformationUpdatePlugin
    {
        /// <summary>
        /// Never assigned in this class; a derived class must set it, otherwise GetPluginId returns
        /// null and GetPluginKey then fails when it calls GetKey on that null.
        /// </summary>
        protected SclTransformationUpdatePluginId SclTransformationPluginId_;

        /// <summary>
        /// Gets the plugin identifier.
        /// </summary>
        public virtual SclTransformationUpdatePluginId GetPluginId()
        {
            return SclTransformationPluginId_;
        }

        /// <summary>
        /// Check if the transformation update parameters are valid for the plugin.
        /// </summary>
        /// <param name="parameters">Transformation parameter.</param>
        /// <returns>True if the plugin can use the parameter set, false otherwise.</returns>
        public virtual bool ValidateParameterS(SclTransformationParameterS parameters)
        {
            // Every parameter set, including null, is accepted unless a derived class narrows it.
            return (true);
        }

        /// <summary>
        /// Check if transformation update can be applied to <paramref name="ied" />.
        /// Assume all IED match by default.
        /// </summary>
        /// <param name="ied">The IED to check.</param>
        /// <param name="transformationCat">The transformation category.</param>
        /// <returns>
        /// True if the IED can be tranformed.
        /// </returns>
        public virtual bool CanApplyTransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat = SclTransformationDefinition.SCL_TRANSFORMATION_CAT.Kind1)
        {
            // Every IED and every category is accepted by default; the default category is Kind1.
            return (true);
        }

        /// <summary>
        /// Start transformation for the specified process reference <paramref name="sclRoot" /> i.e. Invoke at the start of transformation.
        /// </summary>
        /// <param name="sclRoot">Contains IED.</param>
        /// <param name="transformationCat">Defines the transformation category i.e. : Kind1, Kind2 and Kind3.</param>
        /// <param name="updateOrigin">Start update transformation for <see cref="SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.PROCESS" /> mode, otherwise the network. </param>       
        /// <param name="param">The transformation parameter.</param>
        public virtual bool TransformationStart(SclRoot sclRoot,SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN updateOrigin = SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.PROCESS,SclTransformationParameterS param = null)
        {
            // The default start does nothing and reports success, so the caller proceeds to the
            // update step.
            return (true);
        }

        /// <summary>
        /// End transformation  i.e. Invoke at the end of transformation.
        /// </summary>
        public virtual bool TransformationEnd()
        {
            return (true);
        }

        /// <summary>
        /// Gets the plugin reference.
        /// </summary>
        /// <returns>
        /// Returns the plugin identified by :
        /// 1. Unique name.
        /// 2. Transformation kind.
        /// 3. Transformation category.
        /// </returns>
        public virtual SclTransformationPluginReference GetPluginReference()
        {
            // Builds on GetPluginKey, so an override of the key also changes the reference
            // returned here.
            return (GetPluginKey().GetReference());
        }

        /// <summary>
        /// Gets the plugin key.
        /// </summary>
        /// <returns>
        /// Returns the plugin identified by :
        /// 1. Unique name.
        /// 2. Transformation kind.       
        /// </returns>
        public virtual SclTransformationPluginKey GetPluginKey()
        {
            // Key and reference are both derived from the identifier, so overriding GetPluginId
            // alone keeps all three consistent.
            return (GetPluginId().GetKey());
        }

        /// <summary>
        /// The default update changes nothing and still reports success; a derived class that
        /// performs no work therefore never blocks the transformation.
        /// </summary>
        public virtual bool TransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN update, out bool useReverseTransformation, SclTransformationParameterS parameters = null)
        {
            // The out parameter must be assigned before returning; false means no follow-up
            // network update is requested.
            useReverseTransformation = false;

            return (true);
        }

    }
}
