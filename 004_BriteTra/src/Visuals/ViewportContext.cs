/*
 * Holds one viewport item's rectangle, its parent context and the item it belongs to; renderers
 * set Location and Size during layout and read them when painting.
 */
using System.Drawing;

namespace BriteTra.Visuals {
    public class ViewportContext {
        private IViewportItem _target;

        private ViewportContext _parent;
        private Rectangle _bounds;

        public ViewportContext(IViewportItem target) {
            _target = target;
        }

        public ViewportContext(IViewportItem target, ViewportContext parent) :
            this(target) {
            _parent = parent;
        }

        public Rectangle Bounds {
            get { return _bounds; }
            set { _bounds = value; }
        }
        public Point Location {
            get { return _bounds.Location; }
            // Assigning through the field changes the stored rectangle itself, since Rectangle is
            // a value type.
            set { _bounds.Location = value; }
        }
        public Size Size {
            get { return _bounds.Size; }
            set { _bounds.Size = value; }
        }
        public IViewportItem Target {
            get { return _target; }
            set { _target = value; }
        }
        /// <summary>
        /// Null for a top-level context, which ContextToMatrix sizes to the whole viewport.
        /// </summary>
        public ViewportContext Parent {
            get { return _parent; }
            set { _parent = value; }
        }
    }
}
