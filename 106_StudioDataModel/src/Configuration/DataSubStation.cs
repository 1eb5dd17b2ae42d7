/*
 * Substation node of the system structure. Each constructor overload fills in -1 for the id, empty
 * strings or a null parent and ends in the four-argument constructor. That constructor gives the
 * element its own DataSubStationElements child collection.
 */
namespace Studio.Data.Model.Configuration
{
  public class DataSubStation : AbstractDatabaseElement
  {
    public DataSubStation(long id, string name, string description, IElement parent)
      : base(id, name, description, parent)
    {
      Elements = new DataSubStationElements(this);
    }

    public DataSubStation(long id)
      : this(id, string.Empty, string.Empty, null)
    {
    }

    public DataSubStation(long id, IElement parent)
      : this(id, string.Empty, string.Empty, parent)
    {
    }

    public DataSubStation(long id, string name, IElement parent)
      : this(id, name, string.Empty, parent)
    {
    }

    public DataSubStation()
      : this(-1, string.Empty, string.Empty, null)
    {
    }

    public DataSubStation(IElement parent)
      : this(-1, string.Empty, string.Empty, parent)
    {
    }

    public DataSubStation(string name, IElement parent)
      : this(-1, name, string.Empty, parent)
    {
    }

    public override void Accept(IVisitor visitor)
    {
      if (visitor != null)
        visitor.VisitSubStation(this);
    }

    public override object Clone()
    {
      // Goes through the main constructor, so the clone gets a new DataSubStationElements
      // collection and the original's children are not copied here.
      return new DataSubStation(DatabaseId, Name, Description, Parent);
    }

    public override SystemStructureLevelEnum Level
    {
      get { return SystemStructureLevelEnum.Substation; }
    }
  }
}
