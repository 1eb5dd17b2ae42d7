using System;

using TORVATRA.Driver;
using TORVATRA.Driver.ServiceClasses;
using System.IO;
using System.Security.AccessControl;
using TORVATRA.Driver.Common;
using TORVATRA.Logger;
using System.Windows.Forms;

namespace TORVATRA.Driver.Common
{
  public sealed class AppData
  {
    private AppData()
    { }

    /// <summary>
    /// Gets the user data application path.
    /// </summary>
    /// <param name="companyName">Name of the company.</param>
    /// <param name="productName">Name of the product.</param>
    /// <returns></returns>
    public static string UserAppDataProductPath(string companyName, string productName)
    {
      // CreateDirectory returns the existing folder if present, so calling this repeatedly is
      // harmless and always gives a usable path.
      return Directory.CreateDirectory(Path.Combine(Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), companyName), productName)).FullName;
    }

    public static string UserAppDataProductPath()
    {
      return UserAppDataProductPath(Application.CompanyName, Application.ProductName);
    }
  }
}
