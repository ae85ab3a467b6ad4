/*
 * Draws a section as a dark gray header bar showing the folder name and a file count and size
 * line, and lays the section's thumbnails out in rows below the bar. Layout must run before Paint:
 * it gives the section's context and each entry's context their positions and sizes, creates entry
 * contexts on first use, and clears the dirty flags. Setup creates the background buffer and both
 * fonts that Paint needs. The item passed to Layout and Paint must be a Section.
 */
using System.Drawing;

using Microsoft.DirectX.Direct3D;
using Microsoft.DirectX;
using BriteTra.ObjectModel;

namespace BriteTra.Visuals.Renderers {
    public class SectionRenderer: ViewportRenderer {

        private VertexBuffer _vb;
        private Microsoft.DirectX.Direct3D.Font _fontName;
        private Microsoft.DirectX.Direct3D.Font _fontInfo;

        private const int InfoBarHeight = 45;

        private const int DefaultThumbnailSize = 128;
        private const int ThumbnailPadding = 5;

        private static Size _baseSize = new Size(0, InfoBarHeight);

        public SectionRenderer(Device device, ImageCache cache)
            : base(device, cache) {
        }

        protected override void Dispose(bool disposing) {
            if (_vb != null) _vb.Dispose();
            _vb = null;

            if (_fontName != null) _fontName.Dispose();
            _fontName = null;
            if (_fontInfo != null) _fontInfo.Dispose();
            _fontInfo = null;

            base.Dispose(disposing);
        }

        public override Size BaseSize {
            get { return _baseSize; }
        }

        public override void Setup() {
            if (_vb != null) _vb.Dispose();

            CustomVertex.PositionColoredTextured[] backQuad = CreateQuad(Color.DarkGray,
                Color.DarkGray, Color.DarkGray, Color.DarkGray);

            _vb = new VertexBuffer(typeof(CustomVertex.PositionColoredTextured),
                backQuad.Length, Device, Usage.WriteOnly,
                CustomVertex.PositionColoredTextured.Format, Pool.Default);

            GraphicsStream stream = _vb.Lock(0, 0, 0);
            stream.Write(backQuad);
            _vb.Unlock();

            // The fonts of the previous reset are released before new ones replace them.
            if (_fontName != null) _fontName.Dispose();
            if (_fontInfo != null) _fontInfo.Dispose();
            FontDescription desc = new FontDescription();
            desc.FaceName = "Arial";
            desc.Height = 25;
            desc.Quality = FontQuality.ClearType;
            desc.Weight = FontWeight.Bold;
            _fontName = new Microsoft.DirectX.Direct3D.Font(Device, desc);

            desc = new FontDescription();
            desc.FaceName = "Tahoma";
            desc.Height = 15;
            desc.Quality = FontQuality.ClearType;
            desc.Weight = FontWeight.Bold;
            _fontInfo = new Microsoft.DirectX.Direct3D.Font(Device, desc);
        }

        public override void Layout(ViewportState state, IViewportItem item) {
            Section section = item as Section;
            ViewportContext context = item.Context;

            // The height is at first only the header, so thumbnail rows start 5 pixels below it,
            // at y = 50.
            context.Size = new Size(Device.Viewport.Width, InfoBarHeight);

            int x = 5;
            int y = context.Size.Height + 5;
            bool dontAdd = false;

            foreach (SectionEntry entry in section.Entries) {
                dontAdd = false;

                if (entry.Context == null)
                    entry.Context = new ViewportContext(entry, context);
                entry.Context.Location = new Point(x, y);
                entry.Context.Size = new Size(state.ThumbnailSize, state.ThumbnailSize);
                entry.IsDirty = false;

                // After each thumbnail, x moves by its size plus a 5-pixel gap, and the row wraps
                // when the next thumbnail would not end before the width; at width 600 and size
                // 128, thumbnails sit at x = 5, 138, 271 and 404, and then x = 537 wraps because
                // 537 + 133 >= 600.
                x += state.ThumbnailSize + 5;
                if (x + state.ThumbnailSize + 5 >= context.Size.Width) {
                    x = 5;
                    y += state.ThumbnailSize + 5;
                    dontAdd = true;
                }
            }
            // If the last thumbnail just wrapped, y already counts its row; otherwise one more row
            // is added. With no entries the height is still 50 + 133 = 183 at size 128.
            context.Size = new Size(Device.Viewport.Width, y + (dontAdd ? 0 : state.ThumbnailSize + 5));

            section.IsDirty = false;
        }

        public override void Paint(ViewportState state, IViewportItem item) {
            if (_vb == null) return;

            Section section = item as Section;

            int old = item.Context.Size.Height;

            // Need to force the part that drives the strip to ignore the vieport height
            item.Context.Size = new Size(item.Context.Size.Width, InfoBarHeight);
            // The parent case of ContextToMatrix scales by Size, so the bar gets the header height
            // instead of the full section height.
            Device.Transform.World = this.ContextToMatrix(item.Context);
            // Restore old height
            item.Context.Size = new Size(item.Context.Size.Width, old);

            Device.SetTexture(0, null);
            Device.SetStreamSource(0, _vb, 0);
            Device.VertexFormat = CustomVertex.PositionColoredTextured.Format;
            Device.DrawPrimitives(PrimitiveType.TriangleFan, 0, 2);

            // Text is offset by the scroll position plus 4 pixels inside the bar; the info line
            // sits 23 pixels below the 25-pixel name.
            _fontName.DrawText(null, section.Name,
                state.ScrollPosition.X + item.Context.Location.X + 4,
                state.ScrollPosition.Y + item.Context.Location.Y + 4,
                Color.Black.ToArgb());
            // The size is the total divided by 1,000,000 with the "n" format, so 12,345,678 shows
            // as 12.35 in an English culture.
            string str = string.Format("{0} files, {1}MB", section.FileCount,
                ((float)(section.TotalSize / 1000000.0f)).ToString("n"));

            _fontInfo.DrawText(null, str,
                state.ScrollPosition.X + item.Context.Location.X + 4,
                state.ScrollPosition.Y + item.Context.Location.Y + 4 + 23,
                Color.WhiteSmoke.ToArgb());

        }
    }
}
