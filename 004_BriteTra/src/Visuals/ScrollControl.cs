using System.Windows.Forms;

namespace BriteTra.Visuals {
    /// <summary>
    /// The canvas the viewport's device draws on. It takes the focus when clicked, so the mouse
    /// wheel reaches it, and paints no background of its own over the device's frame.
    /// </summary>
    public class ScrollControl : Control {
        public ScrollControl() {
            SetStyle(ControlStyles.Selectable | ControlStyles.Opaque | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint, true);
            TabStop = true;
        }

        protected override void OnMouseDown(MouseEventArgs e) {
            Focus();
            base.OnMouseDown(e);
        }
    }
}
