namespace MyDesign
{
    class MyView : Syncfusion.Windows.Forms.Diagram.View
    {
    }
}
