/*
 * Draws one section entry's thumbnail through Direct3D. Setup builds a four-vertex white textured
 * quad and loads the block texture, both in the managed pool. Paint then scales the cached texture
 * to fit the entry's bounds, keeping its aspect ratio, and centers it. Unless the texture is the
 * cache's loading icon, it draws the block offset beneath it. Setup must run before Paint, which
 * draws nothing until the vertex buffer exists; the viewport calls Setup on every device reset,
 * and Dispose releases both resources.
 */
using System;
using System.Drawing;
using Microsoft.DirectX;
using Microsoft.DirectX.Direct3D;
using CustomVertex=Microsoft.DirectX.Direct3D.CustomVertex;
using BriteTra.ObjectModel;
using BriteTra.Properties;
using Font=System.Drawing.Font;

namespace BriteTra.Visuals.Renderers {
	public class SectionEntryRenderer : ViewportRenderer {
		private VertexBuffer _vb;
		private Texture _block;
		
		#region Cleanup / Disposal
		public SectionEntryRenderer(Device device, ImageCache cache)
			: base(device, cache) {
		}
		protected override void Dispose(bool disposing) {
			if (_vb != null) 
				_vb.Dispose();
			_vb = null;

			if (_block != null)
				_block.Dispose();
			_block = null;

			base.Dispose(disposing);
		}
		#endregion
		#region Implementations
		public override Size BaseSize {
			get { return Size.Empty; }
		}
		public override void Setup() {
			// Initialize a vertex buffer
			if (_vb != null)
				_vb.Dispose();
			CustomVertex.PositionColoredTextured[] rawVerts = CreateQuad(Color.White, Color.White, Color.White, Color.White);
			_vb = new VertexBuffer(typeof(CustomVertex.PositionColoredTextured), rawVerts.Length, Device, Usage.WriteOnly, CustomVertex.PositionColoredTextured.Format, Pool.Managed);
			GraphicsStream stream = _vb.Lock(0, 0, 0);
			stream.Write(rawVerts);
			_vb.Unlock();

			// Load the block image, releasing the one of the previous reset
			if (_block != null)
				_block.Dispose();
			_block = Texture.FromBitmap(Device, Resources.Block, Usage.AutoGenerateMipMap, Pool.Managed);
		}
		public override void Layout(ViewportState state, IViewportItem item) {
			
		}
		public override void Paint(ViewportState state, IViewportItem item) {
			// Nothing is drawn until Setup has built the quad.
			if (_vb == null)
				return;

			SectionEntry entry = item as SectionEntry;
			Rectangle fullBounds = item.Context.Bounds;
			// The entry's bounds are relative to its parent section, so adding the parent's
			// location gives content coordinates; scrolling is applied later by the view
			// transform.
			Int32 x = fullBounds.X + item.Context.Parent.Location.X;
			Int32 y = fullBounds.Y + item.Context.Parent.Location.Y;

			// Draw the thumbnail
			Texture t = Cache[entry.FullPath];
			Single w = t.GetLevelDescription(0).Width;
			Single h = t.GetLevelDescription(0).Height;
			// Images are only shrunk, never enlarged: a 256x128 texture in a 128-wide slot gives
			// ar 2, so w becomes 128 and h becomes 64.
			Single ar = w / h;
			// This next chunk figures out how to best fit the thumbnail into the alloted space, while
			//   keeping it's original aspect ratio
			if (w > h) {
				if (w > fullBounds.Width) {
					w = fullBounds.Width;
					h = fullBounds.Width / ar;
				}
			} else if (h > w) {
				if (h > fullBounds.Height) {
					w = fullBounds.Height * ar;
					h = fullBounds.Height;
				}
			} else if (h > fullBounds.Height) {
				w = fullBounds.Width * ar;
				h = fullBounds.Height * ar;
			}
			// Centering example: a 128x64 image in a 128x128 slot sits 32 pixels below the slot's
			// top.
			Rectangle thumbnailBounds = new Rectangle(
					(Int32)(x + ((fullBounds.Width / 2) - (w / 2.0f))),
					(Int32)(y + ((fullBounds.Height / 2) - (h / 2.0f))),
					(Int32)w,
					(Int32)h
			);
            // Blending by the texture's alpha takes effect because DeviceReset enables
            // AlphaBlendEnable.
            Device.SetRenderState(RenderStates.SourceBlend, (Int32)Blend.SourceAlpha);
            Device.SetRenderState(RenderStates.DestinationBlend, (Int32)Blend.InvSourceAlpha);
			Device.SetStreamSource(0, _vb, 0);
			Device.VertexFormat = CustomVertex.PositionColoredTextured.Format;

			// Draw a block underneath non-thumbnail images
			if (t != Cache.LoadingIcon) {
				Rectangle blockBounds = new Rectangle(thumbnailBounds.Location, thumbnailBounds.Size);
				// The block is shifted right and down by 5% of the drawn size, e.g. 6 and 3 pixels
				// for 128x64, so it peeks out like a shadow.
				blockBounds.Offset((Int32)(w * 0.05), (Int32)(h * 0.05));
				Device.Transform.World = RectangleToMatrix(blockBounds);
				Device.SetTexture(0, _block);
				// The quad is drawn as a two-triangle fan; the block goes first so the thumbnail
				// is drawn over it.
				Device.DrawPrimitives(PrimitiveType.TriangleFan, 0, 2);
			}

			Device.Transform.World = RectangleToMatrix(thumbnailBounds);
			Device.SetTexture(0, t);
			Device.DrawPrimitives(PrimitiveType.TriangleFan, 0, 2);
		} 
		#endregion
	}
}
