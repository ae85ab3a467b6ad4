/*
 * Draws a light gray background quad for the item it is given and does no layout of its own. Setup
 * fills a four-vertex buffer, and Paint positions that buffer through ContextToMatrix and draws it
 * without a texture.
 */
using System.Drawing;

using Microsoft.DirectX.Direct3D;
using Microsoft.DirectX;

namespace BriteTra.Visuals.Renderers {
    public class IndexRenderer: ViewportRenderer {
        private VertexBuffer _vb;

        public IndexRenderer(Device device, ImageCache cache)
            : base(device, cache) {
        }

        protected override void Dispose(bool disposing) {
            if (_vb != null) _vb.Dispose();
            _vb = null;

            base.Dispose(disposing);
        }

        public override Size BaseSize {
            get { return Size.Empty; }
        }

        public override void Setup() {
            // The buffer lives in Pool.Default, which Direct3D drops on device reset, so a
            // repeated Setup replaces it and disposes the old one first.
            if (_vb != null) _vb.Dispose();

            CustomVertex.PositionColoredTextured[] backQuad = CreateQuad(Color.LightGray,
                Color.LightGray, Color.LightGray, Color.LightGray);

            _vb = new VertexBuffer(typeof(CustomVertex.PositionColoredTextured),
                backQuad.Length, Device, Usage.WriteOnly,
                CustomVertex.PositionColoredTextured.Format, Pool.Default);

            // An offset and size of 0 lock the whole buffer.
            GraphicsStream stream = _vb.Lock(0, 0, 0);
            stream.Write(backQuad);
            _vb.Unlock();
        }

        public override void Layout(ViewportState state, IViewportItem item) {
        }

        public override void Paint(ViewportState state, IViewportItem item) {
            if (_vb == null) return;

            // A context without a parent stretches the quad over the whole viewport.
            Device.Transform.World = this.ContextToMatrix(item.Context);

            Device.SetTexture(0, null);
            Device.SetStreamSource(0, _vb, 0);
            Device.VertexFormat = CustomVertex.PositionColoredTextured.Format;
            // Four fan vertices make two triangles.
            Device.DrawPrimitives(PrimitiveType.TriangleFan, 0, 2);
        }
    }
}
