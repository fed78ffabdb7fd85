// Stand-in for MaterialDesignThemes.Wpf.Card: a plain content control (no Material Design look).
namespace MaterialDesignThemes.Wpf
{
    public class Card : System.Windows.Controls.ContentControl
    {
    }
}
