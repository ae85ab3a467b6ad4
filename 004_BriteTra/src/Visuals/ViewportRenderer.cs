/*
 * Base for renderers that draw viewport items with Direct3D and hold the device and image cache.
 * Subclasses create device resources in Setup, set context bounds in Layout and draw in Paint.
 * They release their resources by overriding Dispose(bool) and calling the base. The helpers turn
 * pixel rectangles into world matrices for the unit quad that CreateQuad builds.
 */
using System;
using System.Drawing;

using Microsoft.DirectX;
using Microsoft.DirectX.Direct3D;

namespace BriteTra.Visuals {
    public abstract class ViewportRenderer: IDisposable {
        private Device _device;
        private ImageCache _cache;

        protected ViewportRenderer(Device device, ImageCache cache) {
            _device = device;
            _cache = cache;
        }

        ~ViewportRenderer() {
            GC.SuppressFinalize(this);
            Dispose(false);
        }

        #region IDisposable Members

        public void Dispose() {
            Dispose(true);
        }

        protected virtual void Dispose(bool disposing) {

        }

        #endregion

        public abstract Size BaseSize { get; }

        public Device Device {
            get { return _device; }
        }
        public ImageCache Cache {
            get { return _cache; }
        }

        public abstract void Setup();

        public abstract void Layout(ViewportState state, IViewportItem item);

        public abstract void Paint(ViewportState state, IViewportItem item);

        /// <summary>
        /// Pixel positions measured from the top-left with y downward become positions centred on
        /// the viewport with y upward; at 800 by 600, location (5, 50) maps to (-395, 250), and a
        /// 128 square then spans x -395 to -267 and y 250 to 122.
        /// </summary>
        protected Matrix ContextToMatrix(ViewportContext context) {
            if (context.Parent != null) {
                float x = context.Location.X - (float)Math.Ceiling(_device.Viewport.Width / 2.0d);
                float y = -context.Location.Y + (float)Math.Floor(_device.Viewport.Height / 2.0d);

                return Matrix.Scaling(context.Size.Width, context.Size.Height, 1.0f)
                    * Matrix.Translation(x, y, 0.0f);
            }
                // Without a parent, the location is kept but the quad is scaled to the full
                // viewport size.
                float _x = context.Location.X - (float)Math.Ceiling(_device.Viewport.Width / 2.0d);
                float _y = -context.Location.Y + (float)Math.Floor(_device.Viewport.Height / 2.0d);
                return Matrix.Scaling(_device.Viewport.Width, this._device.Viewport.Height, 1.0f)
                    * Matrix.Translation(_x, _y, 0.0f);
        }

        protected Matrix RectangleToMatrix(Rectangle bounds) {
            // Same mapping as ContextToMatrix, applied to a bare rectangle.
            float x = bounds.X - (float)Math.Ceiling(_device.Viewport.Width / 2.0d);
            float y = -bounds.Y + (float)Math.Floor(_device.Viewport.Height / 2.0d);

            return Matrix.Scaling(bounds.Width, bounds.Height, 1.0f) * Matrix.Translation(x, y, 0.0f);
        }

        protected CustomVertex.PositionColoredTextured[] CreateQuad() {
            return CreateQuad(Color.White, Color.White, Color.White, Color.White);
        }

        protected CustomVertex.PositionColoredTextured[] CreateQuad(Color topLeft, Color topRight, Color bottomLeft, Color bottomRight) {
            // A unit square at depth 1 with its top-left at the origin, reaching down to y = -1,
            // so after scaling and translation it covers the rectangle downward from its location.
            // Vertices run top-left, top-right, bottom-right, bottom-left, the order a triangle
            // fan needs, with texture coordinates from (0,0) to (1,1).
            CustomVertex.PositionColoredTextured[] quad = new CustomVertex.PositionColoredTextured[4];

            quad[0] = new CustomVertex.PositionColoredTextured(0.0f, 0.0f, 1.0f,
                topLeft.ToArgb(), 0.0f, 0.0f);
            quad[1] = new CustomVertex.PositionColoredTextured(1.0f, 0.0f, 1.0f,
                topRight.ToArgb(), 1.0f, 0.0f);
            quad[2] = new CustomVertex.PositionColoredTextured(1.0f, -1.0f, 1.0f,
                bottomRight.ToArgb(), 1.0f, 1.0f);
            quad[3] = new CustomVertex.PositionColoredTextured(0.0f, -1.0f, 1.0f,
                bottomLeft.ToArgb(), 0.0f, 1.0f);

            return quad;
        }
    }
}
