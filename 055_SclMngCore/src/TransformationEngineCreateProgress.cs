/*
 * Describes one progress report raised while an SCL file is turned into a model. Each report holds
 * a coarse step from SclRootStep plus optional sub-step text, a count, an index and a parameter.
 * The percentage and display text are derived from the step's position in the enum.
 */
using System;
using System.Text;

namespace SclMng.Core
{
    public class TransformationEngineCreateProgress
    {

        /// <summary>
        /// Order matters: each member's integer value drives both the percentage and the "Step n/m"
        /// text, so inserting a member shifts all reported numbers.
        /// </summary>
        public enum SclRootStep
        {
            Load,
            BuildModelPhs1,
            BuildModelPhs2
        }

        public SclRootStep Step
        {
            get;
        }
        int Nb;
        int Ix;
        public int ProgressPercentage
        {
            get
            {
                return CalcProgressPercentage();
            }
        }
        public string SubStep
        {
            get;
        }

        public string Parameter
        {
            get;
        }

        TransformationEngineCreateProgress(SclRootStep step, string subStep, int nb, int ix, string parameter)
        {
            this.Step = step;
            this.SubStep = subStep;
            this.Nb = nb;
            this.Ix = ix;
            this.Parameter = parameter;
        }
        public static TransformationEngineCreateProgress Create(SclRootStep step, string subStep, int nb, int ix, string parameter)
        {
            return new TransformationEngineCreateProgress(step, subStep, nb, ix, parameter);
        }

        public static TransformationEngineCreateProgress Create(SclRootStep step)
        {
            return new TransformationEngineCreateProgress(step, null, 0, 0, null);
        }

       

        /// <summary>
        /// Uses integer division over the member count. With three members, Load gives 0,
        /// BuildModelPhs1 gives 33 and BuildModelPhs2 gives 66, so 100 is never reached.
        /// </summary>
        int CalcProgressPercentage()
        {
            int stepnb = Enum.GetNames(typeof(SclRootStep)).Length;
            return 100 * (int)Step / stepnb;
        }

        /// <summary>
        /// Example: BuildModelPhs1 with sub-step "IED" and no parameter yields "Step 2/3 :
        /// BuildModelPhs1 IED".
        /// </summary>
        public string Format()
        {
            StringBuilder strb = new StringBuilder() ;
            strb.AppendFormat("Step {0}/{1} : {2}", (int)Step + 1, Enum.GetNames(typeof(SclRootStep)).Length, Step.ToString());
            if (SubStep != null)
            {
                strb.AppendFormat(" {0}",SubStep);
            }
            if (Parameter != null)
            {
                strb.AppendFormat(" {0}", Parameter);
            }
            return strb.ToString();
        }
    }
}
