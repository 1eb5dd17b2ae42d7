using System.Collections.Generic;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// Iec103 Error List Wrapper.
    /// </summary>
	public class AIec103ErrorListWrapper : AErrorListWrapper
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AIec103ErrorListWrapper"/> class.
        /// </summary>
        /// <param name="eSource">The error list source.</param>
		public AIec103ErrorListWrapper(AErrorListWrapper.ErrorListSource eSource) : base(eSource)
		{}

        /// <summary>
        /// Inits the error list.
        /// </summary>
        public override void InitErrorList()
        {
            AIec103FileDll.Iec103ClearGlobalErrorList();
        }

		/// <summary>
		/// Loads the errors.
		/// </summary>
		public override unsafe void FillErrorList()
		{
			AErrorList pErrList = Errors;
			pErrList.Clear();
			int count = AIec103FileDll.Iec103GetGlobalErrorListCount();
			
			for (int i = 0; i < count; ++i)
			{
                // Get error from Iec103FileLibrary
				sbyte *pErrorBuffer = AIec103FileDll.Iec103GetGlobalErrorListItemText(i);

				if (null != pErrorBuffer)
				{
						pErrList.Add(new string(pErrorBuffer));
				}
			}
		}
	}
}
