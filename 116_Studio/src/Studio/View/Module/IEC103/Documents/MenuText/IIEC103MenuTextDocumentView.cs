/*
 * Extends the general menu-text document view with two setters, one taking a driver-defined
 * language code and one an integer text version.
 */
namespace Studio.View.Module.IEC103.Documents.MenuText
{
  using System;
  using IEC103DotNetDriver.File.Iec103;
  using Studio.View.Library;
  using Studio.View.Module.Document.MenuTextDocument;

  [CLSCompliant(false)]
  public interface IIEC103MenuTextDocumentView : IMenuTextDocumentView, IModificableDocumentView, IDocumentView, IView, IPrintable
  {
    void SetLanguageCode(Iec103MTELanguageCode code);

    void SetTextVersion(int version);
  }
}
