/*
 * Carries an index identifier and version together with a list of elements.
 */
using System.Collections.Generic;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Drivers
{
  public class LatestRemoteOperationResult
  {
    public string IndexId { get; set; }
    public string IndexVersion { get; set; }
    public List<IElement> List { get; set; }
  }
}
