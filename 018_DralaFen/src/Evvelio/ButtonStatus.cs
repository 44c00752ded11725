/*
 * Two button states: released is zero and pushed is one.
 */
namespace DralaFen.Evvelio
{
    public enum ButtonStatus
    {
        BTN_Released = 0,
        BTN_Pushed = 1
    }
}
