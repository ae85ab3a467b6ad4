/*
 * A WinForms control that renders an Index of sections and their entry thumbnails with a Direct3D
 * device onto a canvas panel, scrolled by a vertical scroll bar. OnLoad creates the device and
 * image cache, then the renderers, then runs DeviceReset once so each renderer sets up its
 * resources; later device resets repeat that step. Each paint stacks the sections top to bottom
 * and lays them out when needed. It paints only the sections that meet the visible area, asks the
 * cache for their thumbnails and recomputes the scroll maximum. A loaded image, an index change, a
 * scroll or a new thumbnail size invalidates the control to trigger a repaint, and double-clicking
 * an entry opens its file.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.DirectX;
using Microsoft.DirectX.Direct3D;
using BriteTra.Visuals.Renderers;
using BriteTra.ObjectModel;
using CustomVertex=Microsoft.DirectX.Direct3D.CustomVertex;

namespace BriteTra.Visuals {
	public class Viewport : UserControl {
		#region Data
		/// <summary>
		/// Gap in pixels above the first section, also used in the scroll range arithmetic.
		/// </summary>
		private const Int32 DisplayPadding = 3;
		private const Int32 DefaultThumbnailSize = 128;

		// Misc Variables
		private PerformanceTimer _timer = new PerformanceTimer();
		/// <summary>
		/// Created in SetupDevice, so Cache returns null before OnLoad.
		/// </summary>
		private ImageCache _cache;
		private Index _index;

		// 3D Members
		private Device _device;
		/// <summary>
		/// The first section found visible during the last render.
		/// </summary>
		private Section _focused;
		/// <summary>
		/// While true, RenderSurface draws nothing.
		/// </summary>
		private Boolean _paused;
		/// <summary>
		/// Forces every section to be laid out on the next render; cleared once that render
		/// finishes.
		/// </summary>
		private Boolean _fullLayout;
		private PresentParameters _presentParams;

		// Rendering Members
		private ViewportRenderer _indexRenderer;
		private ViewportRenderer _largeImageRenderer;
		private ViewportRenderer _sectionRenderer;
		private ViewportRenderer _sectionEntryRenderer;

		// Events
		public event EventHandler Navigated;

		// UI Members
		private Int32 _thumbnailSize = DefaultThumbnailSize;
		private System.ComponentModel.IContainer components;
		private VScrollBar scrollBar;
		private ScrollControl panelCanvas;
		#endregion
		#region Creation and Loading
		/// <summary>
		/// ResizeRedraw repaints on resize, and mouse input is taken from the canvas because it
		/// covers the drawing area.
		/// </summary>
		public Viewport() {
			InitializeComponent();
			SetStyle(ControlStyles.ResizeRedraw, true);
			panelCanvas.MouseWheel += new MouseEventHandler(panelCanvas_MouseWheel);
			panelCanvas.MouseUp += new MouseEventHandler(panelCanvas_MouseUp);
			panelCanvas.MouseDoubleClick +=new MouseEventHandler(panelCanvas_MouseDoubleClick);
		}
		protected override void OnLoad(EventArgs e) {
			base.OnLoad(e);
			SetupDevice();
			// Renderers are built after SetupDevice because they need the device and the cache.
			_indexRenderer = new Renderers.IndexRenderer(_device, _cache);
			_sectionRenderer = new Renderers.SectionRenderer(_device, _cache);
			_sectionEntryRenderer = new Renderers.SectionEntryRenderer(_device, _cache);
			// Called directly so render states and each renderer's Setup run before the first
			// paint.
			DeviceReset(null, EventArgs.Empty);
		}
		#endregion
		#region Properties (Public)
		public ImageCache Cache {
			get { return _cache; }
		}
		public Index Index {
			get { return _index; }
			// A new index gets a fresh root context and a Changed handler; the handler on a
			// replaced index is detached.
			set {
				if (_index != null) _index.Changed -= new EventHandler(_index_Changed);
				_index = value;
				if (_index != null) { 
					_index.Context = new ViewportContext(_index);
					_index.Changed += new EventHandler(_index_Changed);
				}
				Invalidate();
			}
		}
		public Int32 ThumbnailSize {
			get { return _thumbnailSize; }
			set {
				// One small step is one thumbnail and a page is three, e.g. 128 and 384.
				scrollBar.SmallChange = value;
				scrollBar.LargeChange = value * 3;
				_thumbnailSize = value;
				_fullLayout = true;
				this.Invalidate(); 
			}
		}
		public Section FocusedSection {
			get { return _focused; }
		}
		public Boolean IsPaused {
			get { return _paused; }
			set { _paused = value; }
		}
		#endregion
		#region Methods (Public)
		public void NavigateTo(Section target) {
			// A section near the end scrolls only as far as the bottom of the content.
			scrollBar.Value = Math.Min(target.Context.Location.Y - DisplayPadding + 1, scrollBar.Maximum - scrollBar.LargeChange + 1);
			Invalidate();
		}
		protected override void OnPaint(PaintEventArgs e) {
			RenderSurface(e.ClipRectangle);
		}
		#endregion
		#region Methods (Private) - ViewportRenderers
		private void SetupDevice() {
			_presentParams = new PresentParameters();
			_presentParams.DeviceWindow = panelCanvas;
			_presentParams.Windowed = true;
			_presentParams.SwapEffect = SwapEffect.Discard;
			// Rendering goes to the canvas panel, windowed, with software vertex processing.
			_device = new Device(0, DeviceType.Hardware, panelCanvas, CreateFlags.SoftwareVertexProcessing, _presentParams);
			_device.DeviceLost += new EventHandler(DeviceLost);
			_device.DeviceReset += new EventHandler(DeviceReset);
			_device.DeviceResizing += new System.ComponentModel.CancelEventHandler(DeviceResizing);
			_cache = new ImageCache(_device);
			_cache.ImageLoaded += new EventHandler(_cache_ImageLoaded);
		}
		private void RenderSurface(Rectangle clipRectangle) {
			// Don't try to render of the device isnt loaded
			if (_device == null)
				return;

			// Check to see if we are paused
			if (_paused)
				return;

			// Performance
			double currentSeconds = _timer.Elapsed;

			// DirectX Device
			try {
				_device.BeginScene();
			} catch {
				// Device lost, so reset and forget about it; while the device cannot be reset
				// yet (minimized, screen locked), the reset is tried again on the next paint.
				try {
					_device.Reset(new PresentParameters[] { _presentParams });
				} catch {
				}
				return;
			}
			// Orthographic projection sized to the viewport in pixels, with depth from 0 to 2.
			_device.Transform.Projection = Matrix.OrthoLH(_device.Viewport.Width, _device.Viewport.Height, 0.0f, 2.0f);
			_device.Transform.View = Matrix.Identity;
			_device.Transform.World = Matrix.Identity;

			// Draw the viewport and sections
			Rectangle viewableBounds = new Rectangle(0, scrollBar.Value, _device.Viewport.Width, _device.Viewport.Height);
			ViewportState state = new ViewportState();
			state.ThumbnailSize = _thumbnailSize;
			state.ScrollPosition = new Point(0, -scrollBar.Value);
			Section focusedSection = null;
			if (_index != null) {

				// Setup the index context
				_index.Context.Location = new Point(0, -1);
				_index.Context.Size = new Size(_device.Viewport.Width, _device.Viewport.Height + 2);

				// Paint the index
				_indexRenderer.Paint(state, _index);

				// Draw hierarchy
				_device.Transform.View = Matrix.Translation(0, scrollBar.Value, 0);
				Int32 top = DisplayPadding;
				foreach (Section section in _index.Sections) {
					// Section Contexts
					if (section.Context == null) {
						// A context is created lazily the first time a section is rendered,
						// parented to the index context.
						section.Context = new ViewportContext(section, _index.Context);
					}
					// Sections are stacked: each starts where the previous one's height ended.
					section.Context.Location = new Point(0, top);

					// Render Layout
					if (_fullLayout || section.IsDirty)
						_sectionRenderer.Layout(state, section);

					// Check if the viewport contains this section
					if (section.Context.Bounds.IntersectsWith(viewableBounds) || viewableBounds.Contains(section.Context.Bounds)) {
						// Check for FocusedSection
						if (focusedSection == null)
							focusedSection = section;

						// Render Hierarchy
						_sectionRenderer.Paint(state, section);

						// Thumbnail Loading
						foreach (SectionEntry entry in section.Entries) {
							// Thumbnails are requested only for visible sections, so images load
							// as they scroll into view; ImageLoaded then triggers a repaint.
							_cache.EnsurePresent(entry.FullPath);
							_sectionEntryRenderer.Paint(state, entry);
						}
					}
					top += section.Context.Size.Height;
				}

				// Converts total content height into the largest scroll value: content taller than
				// the viewport by N pixels gives a maximum of N plus a page (three thumbnails, the
				// LargeChange) less one, as the scroll bar reaches only Maximum - LargeChange + 1.
				top -= _device.Viewport.Height;
				// Example: sections ending at 1500 with a 600-pixel viewport and 128 thumbnails
				// give top 1286 and Maximum 1283, so the largest value is 1283 - 384 + 1 = 900.
				top += DisplayPadding + _thumbnailSize * 3 - 1;

				// Update scroll bar 
				if (scrollBar.Maximum != top - DisplayPadding)
					scrollBar.Maximum = top - DisplayPadding;
				scrollBar.Minimum = 0;
			}

			// End DirectX Device
			_device.EndScene();
			try {
				_device.Present();
			} catch {
				// Partially blank
			}

			// Cache
			_focused = focusedSection;
			// After one full pass, later paints re-lay out only dirty sections.
			_fullLayout = false;
			TimeSpan wasted = TimeSpan.FromSeconds(_timer.Elapsed - currentSeconds);
		}
		#endregion
		#region Events (Private)
		private void DeviceLost(object sender, EventArgs e) {
		}
		private void DeviceReset(object sender, EventArgs e) {
			// Device state must be set again after every reset. Lighting is off because the
			// vertices carry their own color, and alpha blending is on for the renderers' blend
			// states.
			_device.RenderState.CullMode = Cull.CounterClockwise;
			_device.RenderState.Lighting = false;
			_device.RenderState.ZBufferEnable = false;
			_device.RenderState.Clipping = true;
			_device.RenderState.AlphaBlendEnable = true;
			if (_indexRenderer != null) _indexRenderer.Setup();
			if (_largeImageRenderer != null) _largeImageRenderer.Setup();
			if (_sectionRenderer != null) _sectionRenderer.Setup();
			if (_sectionEntryRenderer != null) _sectionEntryRenderer.Setup();
		}
		private void DeviceResizing(object sender, System.ComponentModel.CancelEventArgs e) {
			// A resize forces all sections to be laid out on the next render.
			_fullLayout = true;
		}
		private void _cache_ImageLoaded(object sender, EventArgs e) {
			Invalidate();
		}
		private void scrollBar_Scroll(object sender, ScrollEventArgs e) {
			Invalidate();
			if (Navigated != null)
				Navigated(this, EventArgs.Empty);
		}
		private void panelCanvas_MouseWheel(object sender, MouseEventArgs e) {
			// One notch (Delta 120) at 3 lines with 128 thumbnails moves 3 x 64 = 192 pixels; a
			// positive delta scrolls up, and the result is clamped to the scroll range.
			Int32 preferredMove = (e.Delta * SystemInformation.MouseWheelScrollLines / 120) * (this.ThumbnailSize / 2);
			if ((scrollBar.Value - preferredMove) < 0)
				scrollBar.Value = 0;
			else if ((scrollBar.Value - preferredMove) > scrollBar.Maximum - scrollBar.LargeChange + 1)
				scrollBar.Value = scrollBar.Maximum - scrollBar.LargeChange + 1;
			else
				scrollBar.Value -= preferredMove;
			// The cast yields null, which scrollBar_Scroll does not read.
			scrollBar_Scroll(this, EventArgs.Empty as ScrollEventArgs);
		}
		/// <summary>
		/// Hit test in canvas coordinates: section bounds are shifted by the scroll value, entry
		/// bounds are relative to their section, and the first containing entry wins, or null if
		/// none does.
		/// </summary>
		private SectionEntry EntryAtPoint(Point point) {
			if (_index == null)
				return null;
			foreach(Section section in _index.Sections) {
				Rectangle bounds = section.Context.Bounds;
				bounds.Offset(0, -scrollBar.Value);
				if (bounds.Contains(point)) {
					foreach (SectionEntry entry in section.Entries) {
						Rectangle entryBounds = entry.Context.Bounds;
						entryBounds.Offset(bounds.X, bounds.Y);
						if (entryBounds.Contains(point)) {
							return entry;
						}
					}
				}

			}
			return null;
		}
		private void panelCanvas_MouseUp(object sender, MouseEventArgs e) {
		}
		private void panelCanvas_MouseDoubleClick(object sender, MouseEventArgs e) {
			SectionEntry entry = EntryAtPoint(e.Location);
			if (entry == null)
				return;

			// Opens the file with whatever program the shell associates with it.
			ProcessStartInfo info = new ProcessStartInfo(entry.FullPath);
			// Mono's shell execute does not hand a file to its program; xdg-open does.
			if (Environment.OSVersion.Platform == PlatformID.Unix)
				info = new ProcessStartInfo("xdg-open", "\"" + entry.FullPath + "\"");
			info.WindowStyle = ProcessWindowStyle.Maximized;
			Process.Start(info);
		}
		private void _index_Changed(object sender, EventArgs e) {
			this.Invalidate();
		}
		#endregion
		#region Disposal
		/// <summary>
		/// Renderers are disposed before the device because they hold resources created on it.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if (components != null) {
					components.Dispose();
				}
				if (_indexRenderer != null) _indexRenderer.Dispose();
				if (_sectionRenderer != null) _sectionRenderer.Dispose();
				if (_sectionEntryRenderer != null) _sectionEntryRenderer.Dispose();
				if (_device != null) _device.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion
		#region Designer Code
		/// <summary>
		/// The scroll bar docks right and the canvas fills the rest; LargeChange 1 and Maximum 0
		/// hold until ThumbnailSize and rendering set them.
		/// </summary>
		private void InitializeComponent() {
			this.scrollBar = new System.Windows.Forms.VScrollBar();
			this.panelCanvas = new BriteTra.Visuals.ScrollControl();
			this.SuspendLayout();
			// 
			// scrollBar
			// 
			this.scrollBar.Dock = System.Windows.Forms.DockStyle.Right;
			this.scrollBar.LargeChange = 1;
			this.scrollBar.Location = new System.Drawing.Point(719, 0);
			this.scrollBar.Maximum = 0;
			this.scrollBar.Name = "scrollBar";
			this.scrollBar.Size = new System.Drawing.Size(18, 632);
			this.scrollBar.TabIndex = 1;
			this.scrollBar.Scroll += new System.Windows.Forms.ScrollEventHandler(this.scrollBar_Scroll);
			// 
			// panelCanvas
			// 
			this.panelCanvas.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelCanvas.Location = new System.Drawing.Point(0, 0);
			this.panelCanvas.Name = "panelCanvas";
			this.panelCanvas.Size = new System.Drawing.Size(719, 632);
			this.panelCanvas.TabIndex = 0;
			// 
			// Viewport
			// 
			this.Controls.Add(this.panelCanvas);
			this.Controls.Add(this.scrollBar);
			this.Name = "Viewport";
			this.Size = new System.Drawing.Size(737, 632);
			this.ResumeLayout(false);
		}
		#endregion
	}

	/// <summary>
	/// Per-render settings passed to each renderer's Layout and Paint.
	/// </summary>
	public class ViewportState {
		public Int32 ThumbnailSize;
		public Point ScrollPosition;
		public Section FocusedSection;
	}
}
