/*
 * Pairs a handler method with the object it is invoked on, as CommandManager stores it for each
 * command.
 */
using System.Reflection;

namespace Studio.Infrastructure
{
    class CommandHandlerInfo
    {
        private MethodInfo mMethodInfo;
        private object mMethodObject;
        /// <summary>
        /// Starts false; UnregisterHandlers sets it so that RemoveNotNecessaryHandlers drops the
        /// entry from its command's list.
        /// </summary>
        private bool mIsNotNeeded = false;

        public CommandHandlerInfo(MethodInfo methodInfo, object methodObject)
        {
            this.mMethodInfo = methodInfo;
            this.mMethodObject = methodObject;
        }

        public MethodInfo MethodInfo
        {
            get
            {
                return this.mMethodInfo;
            }
            
        }
        
        public object MethodObject
        {
            get
            {
                return this.mMethodObject;
            }
            
        }

        public bool IsNotNeeded
        {
            get
            {
                return this.mIsNotNeeded;
            }
            set
            {
                this.mIsNotNeeded = value;
            }
        }
    }
}
