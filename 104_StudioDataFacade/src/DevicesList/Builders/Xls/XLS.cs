/*
 * Concrete AbstractExBuilder in the Xls namespace; Build is its single entry point for producing
 * an ExComponent.
 */
using System;
using Studio.Data.Facade.DevicesList.Data;

namespace Studio.Data.Facade.DevicesList.Builders.Xls
{
    public class Xls : AbstractExBuilder
    {
        public override ExComponent Build()
        {
            throw new NotImplementedException();
        }
    }
}
