using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;

using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Progress;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Tools;

namespace Lorvenia.SettingConverter.Rules.Units
{
  /// <summary>
  /// Units template.
  /// </summary>
  public class UnitTemplate : OperationProgress
  {
    #region Properties.
    /// <summary>
    /// The dictionary of units.
    /// </summary>
    public IDictionary<string, UnitInfo> Units
    {
      get
      {
        return units;
      }
    }
    #endregion
    
    #region Fields.
    private readonly Dictionary<string, UnitInfo> units = new Dictionary<string, UnitInfo>();
    #endregion

    #region Loading.
    /// <summary>
    /// Loads the measurement units.
    /// </summary>
    /// <param name="filePath">the file from which the template must be loaded</param>
    /// <param name="schemaFilePath">the schema file path</param>
    /// <returns></returns>
    public bool Load(string filePath, string schemaFilePath)
    {
      // Errors and units are cleared first so a reload never mixes in results from an earlier
      // file.
      bool valid = true;
      ClearErrors();
      units.Clear();
      try
      {
        // 1. Find the units file, load XML document.
        XNamespace ns = "http://www.vendor.example/LORVENIA/SettingConverter/Units";
        // 2. Create a schema set, prepare for validation in real time (while reading).
        XmlSchemaSet schemaSet = new XmlSchemaSet();
        // The schema is bound to the units namespace, so elements are validated only when the
        // document uses that namespace.
        schemaSet.Add(ns.NamespaceName, schemaFilePath);
        XDocument document;
        // Schema problems go to ValidationEventHandler as the document is read, so they are
        // collected instead of stopping the load.
        using (XmlReader reader = XmlValidatedReader.GetReader(filePath, schemaSet, ValidationEventHandler))
        {
          document = XDocument.Load(reader);
        }
        // 4. If valid, fill the units dictionary.
        valid = Errors.Count == 0;
        if (valid)
        {
          foreach (XElement unitElement in document.Element(ns + "template").Element(ns + "units").Elements(ns + "unit"))
          {
            // 5. Get unit attributes.
            var symbol = unitElement.Element(ns + "symbol").Value;
            List<BaseUnit> baseUnits = new List<BaseUnit>();
            foreach (XElement baseUnitElement in unitElement.Elements(ns + "baseUnit"))
            {
              var baseUnitSymbol = baseUnitElement.Element(ns + "symbol")?.Value;
              var baseUnitSymbolHash = baseUnitElement.Element(ns + "symbolHash")?.Value;
              var baseUnitPowerString = baseUnitElement.Element(ns + "power")?.Value;
              // A base unit with no power element defaults to a power of 1.
              var baseUnitPower = baseUnitPowerString != null ? ExpressionFactory.ConvertToInt(baseUnitPowerString) : 1;
              var baseUnit = new BaseUnit(baseUnitSymbol, baseUnitSymbolHash, true, 0, baseUnitPower);
              baseUnits.Add(baseUnit);
            }
            UnitInfo unitInfo = new UnitInfo(baseUnits);
            // Dictionary.Add throws on a duplicate unit symbol; the catch below then reports the
            // file as failed, and the units already added stay in the dictionary.
            units.Add(symbol, unitInfo);
          }
        }
      }
      catch (Exception ex)
      {
        // Any exception, including a missing file or schema, is recorded as an error and makes
        // Load return false.
        AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, ex.Message);
        valid = false;
      }
      return valid;
    }

    /// <summary>
    /// Handler that receives validation errors.
    /// </summary>
    /// <param name="sender">the sender of the event</param>
    /// <param name="e">the validation error</param>
    private void ValidationEventHandler(object sender, System.Xml.Schema.ValidationEventArgs e)
    {
      AddError(e.Message);
    }
    #endregion
  }
}
