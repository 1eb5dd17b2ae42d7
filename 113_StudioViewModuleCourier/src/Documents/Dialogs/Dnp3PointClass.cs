/*
 * Pairs a read-only display name with an integer value; both are fixed at construction and have no
 * setters.
 */
namespace Studio.View.Module.Courier.Documents.Dialogs {
  public class Dnp3PointClass {
    private string mName;
    private int    mValue;
    
    public Dnp3PointClass(string name, int value) {
      this.mName  = name;
      this.mValue = value;
    }
    
    /// <summary>
    /// Returning the name makes list and combo controls display it.
    /// </summary>
    public override string ToString() {
      return this.mName;
    }
    
    public string Name {
      get {
        return this.mName;
      }    
    }
    
    public int Value {
      get {
        return this.mValue;
      }
    }
  }
}
