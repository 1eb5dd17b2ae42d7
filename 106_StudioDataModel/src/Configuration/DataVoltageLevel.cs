/*
 * Voltage level node of the system structure. Each constructor overload fills in -1 for the id,
 * empty strings or a null parent and ends in the four-argument constructor. That constructor gives
 * the element its own DataVoltageLevelElements child collection.
 */
namespace Studio.Data.Model.Configuration
{
  public class DataVoltageLevel : AbstractDatabaseElement
  {
    public DataVoltageLevel(long id, string name, string description, IElement parent)
      : base(id, name, description, parent)
    {
      Elements = new DataVoltageLevelElements(this);
    }

    public DataVoltageLevel(long id)
      : this(id, string.Empty, string.Empty, null)
    {
    }

    public DataVoltageLevel(long id, IElement parent)
      : this(id, string.Empty, string.Empty, parent)
    {
    }

    public DataVoltageLevel(long id, string name, IElement parent)
      : this(id, name, string.Empty, parent)
    {
    }

    public DataVoltageLevel()
      : this(-1, string.Empty, string.Empty, null)
    {
    }

    public DataVoltageLevel(IElement parent)
      : this(-1, string.Empty, string.Empty, parent)
    {
    }

    public DataVoltageLevel(string name, IElement parent)
      : this(-1, name, string.Empty, parent)
    {
    }

    public override void Accept(IVisitor visitor)
    {
      if (visitor != null)
        visitor.VisitVoltageLevel(this);
    }

    public override object Clone()
    {
      // Goes through the main constructor, so the clone gets a new DataVoltageLevelElements
      // collection and the original's children are not copied here.
      return new DataVoltageLevel(DatabaseId, Name, Description, Parent);
    }

    public override SystemStructureLevelEnum Level
    {
      get { return SystemStructureLevelEnum.VoltageLevel; }
    }
  }
}
