/*
 * Prints a document made of three optional components: a header and a footer repeated on every
 * page, and a body that continues until it reports Printed. On each page the header and footer are
 * reset and rendered in full, while the body keeps its state between pages. The body's state
 * decides whether another page follows. Body, header and footer are all reset after the job so the
 * document can be printed again.
 */
using System.Drawing.Printing;
using Melrovex.Print.Components;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Document
{
    public class GenericPrintDocument: HFPrintDocument
    {
        /// <summary>
        /// Section heights applied at the start of each job, replacing whatever was set on the
        /// inherited HeaderHeight and FooterHeight.
        /// </summary>
        protected const int mFooterHeight = 30;
        protected const int mHeaderHeight = 110;
        
        /// <summary>
		/// Тело документа
		/// </summary>
		private IPrintComponent mBodyComponent;
        /// <summary>
		/// Получает или задает объект отвечающий за отображение тела документа
		/// </summary>
		public IPrintComponent BodyComponent { get {return mBodyComponent;} set {mBodyComponent = value;} }
        /// <summary>
		/// Заголовок документа
		/// </summary>
		private IPrintComponent mHeaderComponent;
        /// <summary>
		/// Получает или задает объект отвечающий за отображение заголовка документа
		/// </summary>
		public IPrintComponent HeaderComponent{ get {return mHeaderComponent;} set {mHeaderComponent = value;} }

        /// <summary>
		/// Подвал документа
		/// </summary>
		private IPrintComponent mFooterComponent;
        /// <summary>
		/// Получает или задает объект отвечающий за отображение подвала документа
		/// </summary>
		public IPrintComponent FooterComponent { get {return mFooterComponent;} set {mFooterComponent = value;}}
        
        protected override void OnBeginPrint(PrintEventArgs e)
        {
            try 
            {
                FooterHeight = mFooterHeight;
                HeaderHeight = mHeaderHeight;
                 
                if(BodyComponent != null)
                {
                    // Clears any state left from an earlier or aborted job, so the body starts
                    // from its first row.
                    BodyComponent.ResetState();
                }
            }
            finally
            {
                base.OnBeginPrint(e);
            }
        }
        
        protected override void OnEndPrint(PrintEventArgs e)
        {
            try
            {
                if(BodyComponent != null)
                {
                    BodyComponent.ResetState();
                }
                if(HeaderComponent != null)
                {
                    HeaderComponent.ResetState();
                }
                if(FooterComponent != null)
                {
                    FooterComponent.ResetState();
                }
            }
            finally
            {
                base.OnEndPrint(e);
            }
        }
        
        protected override void PrintFooter(SectionDescription sectionDescription)
        {
            if(mFooterComponent == null) return;
            // Resetting before each render makes the footer print completely on every page instead
            // of only on the first.
            mFooterComponent.ResetState();
            FooterComponent.Render(new System.Drawing.Size(sectionDescription.Width, sectionDescription.Height));
        }

        protected override void PrintHeader(SectionDescription sectionDescription)
        {
            if (HeaderComponent == null) return;
			HeaderComponent.ResetState();
			HeaderComponent.Render(new System.Drawing.Size(sectionDescription.Width, sectionDescription.Height));
        }

        protected override bool PrintBody(SectionDescription sectionDescription)
        {
             if (BodyComponent == null) return false;
			 BodyComponent.Render(new System.Drawing.Size(sectionDescription.Width, sectionDescription.Height));
			 // Returning true sets HasMorePages; a null body gives a single page with only the
			 // header and footer.
			 return BodyComponent.State != ComponentPrintState.Printed;
        }
    }
}
