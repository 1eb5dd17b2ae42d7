using SclMng.Core;

namespace SclMng.Plugin
{
    
    /// <summary>
    /// SclMng transformation update plugin. 
    /// Root class for transformation update plugin. Derived classes shall override the virtual methods
    /// </summary>
    public interface ITransformationUpdatePlugin 
    {
        /// <summary>
        /// Gets the plugin identifier.
        /// </summary>
        SclTransformationUpdatePluginId GetPluginId();

        /// <summary>
        /// Check if the transformation update parameters are valid for the plugin.
        /// </summary>
        /// <param name="parameters">Transformation parameter.</param>
        /// <returns>Returns true if the plugin can use the parameter set, false otherwise.</returns>
        bool ValidateParameterS(SclTransformationParameterS parameters);

        /// <summary>
        /// Check if transformation update can be applied to <paramref name="ied" />.
        /// </summary>
        /// <param name="ied">The IED to check.</param>
        /// <param name="transformationCat">The transformation category.</param>
        /// <returns>
        /// True if the IED can be tranformed.
        /// </returns>
        bool CanApplyTransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat = SclTransformationDefinition.SCL_TRANSFORMATION_CAT.Kind1);


        /// <summary>
        /// Start transformation for the specified process reference <paramref name="sclRoot" /> i.e. Invoke at the start of transformation.
        /// </summary>
        /// <param name="sclRoot">Contains IED.</param>
        /// <param name="transformationCat">Defines the transformation category i.e. : Kind1, Kind2 and Kind3.</param>
        /// <param name="updateOrigin">Start update transformation for <see cref="SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.PROCESS" /> mode, otherwise the network. </param>       
        /// <param name="param">The transformation parameter.</param>
        /// <returns>Start Transformation successfully </returns>
        bool TransformationStart(SclRoot sclRoot,SclTransformationDefinition.SCL_TRANSFORMATION_CAT transformationCat, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN updateOrigin, SclTransformationParameterS param = null);

        /// <summary>
        /// End transformation  i.e. Invoke at the end of transformation.
        /// </summary>
        /// <returns>Transformation End successfully </returns>
        bool TransformationEnd();
       

        /// <summary>
        /// Update the SCL for the process reference pass.
        /// </summary>
        /// <param name="ied">The SCL IED.</param>
        /// <param name="update">Kind of process requirement need to be update.
        ///    if <paramref name="update" /> has the flag <see cref="SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.NETWORK" />,
        ///    it requires the transformation of the network aspect, else it requires the transformation for process.
        ///    This flag is redundant with <paramref name="param" />.GetOrigin().
        /// </param>
        /// <param name="useReverseTransformation">
        ///     Check for second flag: Network update needed only when update origin is <see cref="SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN.PROCESS" />.
        ///     If update is required for the network too. this flag must be set to true, false for
        ///     transformation from Process to Network only.
        /// </param>
        /// <param name="param">Parameters used for the transformation.</param>
        /// <returns>
        /// True if the transformation of SCL has been done successfully else false and the plugin
        /// is unable to perform transformation for the requirement.
        /// </returns>
        bool TransformationUpdate(IED ied, SclTransformationDefinition.SCL_TRANSFORMATION_UPDATE_ORIGIN update, out bool useReverseTransformation, SclTransformationParameterS param = null);
        
    }
}
